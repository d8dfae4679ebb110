' Builds an analytic commission report per professional on postback. The date range and
' professional come from the query string, and the report is rendered as server-side tables inside
' Content_scroll. Page_Load checks the session and decides when the report runs. mSubCarregaTela
' opens the database and runs CriaComissao to fill global temporary tables. It reads those tables
' back, joined to the comanda, client, service and employee tables, and walks the rows in a
' control-break loop. Rows must arrive ordered by salon, professional and comanda code, because
' each change of those keys closes a total row and opens the next group. Two database parameters
' choose between a vista/prazo/pendura/card-fee layout and a fatura/percentage/commission layout.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient


''' <summary>
''' Every report value is a local of mSubCarregaTela, so the only state carried between requests is
''' what it reads from the session (gsUserID, UserDB, Password) and from the query string.
''' </summary>
Public Class frmFechaDetProf_content
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request. An empty gsUserID stops everything before any database work.
    ''' Otherwise the report is built only on postbacks, and Timer1 is switched on only for the
    ''' first, non-postback request, so the first response carries no report and the timer is off
    ''' once a postback has built one.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the check fails, the message and return URL are left in the session. The redirect
        ' is done by script in the body's OnLoad, pointing parent.document, so the whole enclosing
        ' window moves to the error page rather than only this page. Exit Sub keeps the report
        ' from running.
        If (Session("gsUserID") = "") Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If

        If Page.IsPostBack Then
            mSubCarregaTela()
        End If

        Timer1.Enabled = Not Page.IsPostBack

    End Sub

    ''' <summary>
    ''' Order of work: read two parameters, rebuild the global temporary tables with CriaComissao,
    ''' read them back in one ordered query, then emit one table per professional with comanda and
    ''' professional totals. If the connection cannot be opened, only the error panel is shown.
    ''' </summary>
    Private Sub mSubCarregaTela()

        Dim oConn As New System.Data.SqlClient.SqlConnection
        Try
        ' Credentials come from the session; a False result sends control to the Else branch at
        ' the end, which shows the error panel instead of the report.
        If (gSubAbreDatabase(Session("UserDB"), Session("Password"), oConn)) Then
            Dim mSQL As String
            Dim oRs As SqlClient.SqlDataReader = Nothing
            mSQL = ""

            Dim nPagComVista As Integer
            Dim nParComissao As Integer
            ' Val turns non-numeric text into 0, and "0" is passed as the default. nPagComVista
            ' picks the layout: 0 gives the vista/prazo/pendura/card-fee columns, any other value
            ' the fatura/%/commission columns. nParComissao is consulted only when nPagComVista is
            ' 0, and then any non-zero value leaves the tables without a column header row.
            nPagComVista = Val(gFunPegaParametroSQL(oConn, "gnParComVista", "0"))
            nParComissao = Val(gFunPegaParametroSQL(oConn, "gnParRelComissao", "0"))

            '**************************************************************************
            Dim nSubTotVistaCom As Decimal = 0
            ' The nSub* totals accumulate over one professional and are reset when salon or
            ' professional changes. The nTot* totals below accumulate over one comanda and are
            ' reset when its code changes. Every detail row adds into both sets.
            Dim nSubTotCartaoCom As Decimal = 0
            Dim nSubTotCaixaCom As Decimal = 0
            Dim nSubTxaCartao As Decimal = 0

            '----
            Dim nTotVistaCom As Decimal = 0
            Dim nTotCartaoCom As Decimal = 0
            Dim nTotCaixaCom As Decimal = 0
            Dim nTxaCartao As Decimal = 0
            '**************************************************************************

            Dim sSalao As String = ""
            ' sSalao, sCodFunc and sCodigo hold the keys of the group currently open; their empty
            ' starting values mark that no group has been opened yet. nNumMax counts the comandas
            ' of the open professional.
            Dim sCodFunc As String = ""
            Dim sCodigo As String = ""
            Dim nNumMax As Long = 0
            Dim sDataDe As String = ""
            Dim sDataAte As String = ""
            Dim sFlaFatura As String = ""
            Dim nProfissional As String = ""
            Dim sFiltro As String

            Dim oDivRpt As HtmlGenericControl
            Dim oTabRpt As Table
            Dim oRow As TableRow
            Dim oCell As TableCell
            '
            '-----------------------
            '-- Recupera Paramentros
            '-----------------------
            sDataDe = Request.QueryString("DataDe")
            ' DataDe and DataAte are expected as dd/MM/yyyy text; they are shown in the print
            ' header as received and reordered for the procedure further down.
            sDataAte = Request.QueryString("DataAte")
            sFlaFatura = Request.QueryString("chkFlaFatura")
            nProfissional = Request.QueryString("cboProfiss")
            sFiltro = ""

            ' These first controls matter only when the query returns no rows: then the final
            ' professional total row goes into this header-less table and appears alone, with zero
            ' sums and a count of 0.
            oDivRpt = New HtmlGenericControl("DIV")
            oTabRpt = New Table
            oRow = New TableRow
            oCell = New TableCell
            '
            '----------------
            '-- Imprime Filtro
            '----------------
            sFiltro = "Analítico - Profissional: Período de " + sDataDe + " até " + sDataAte
            ' InnerText encodes the text, so the query-string dates appear literally. The header
            ' is written before the dates are reordered, so it shows them in the entered form.
            Me.header_print.InnerText = sFiltro
            '
            '-------------------------
            '-- Prepara para o Relatório
            '-------------------------
            sDataDe = Mid(sDataDe, 7, 4) + Mid(sDataDe, 4, 2) + Mid(sDataDe, 1, 2)
            ' Reorders by position to yyyyMMdd, as on the line above: characters 7 to 10 become
            ' the year, 4 to 5 the month and 1 to 2 the day. Text of any other shape is rearranged
            ' blindly by the same positions.
            sDataAte = Mid(sDataAte, 7, 4) + Mid(sDataAte, 4, 2) + Mid(sDataAte, 1, 2)

            '------------------------------
            '-- Executa procedure comissão
            '------------------------------
            ' CriaComissao fills global temporary tables, shared by every connection: it runs in one
            ' transaction with the reading below, so another run waits until this one has read them.
            gSubExecutaSQL(oConn, "BEGIN TRANSACTION")
            mSQL = ""
            ' Each value is embedded as a single-quoted literal, with embedded quotes doubled in
            ' the dates and professional code, so the procedure receives the yyyyMMdd dates, the
            ' current salon and the chosen professional as strings.
            mSQL = mSQL + "EXEC CriaComissao "
            mSQL = mSQL + "   @DtaIni  = '" + Replace(sDataDe, "'", "''") + "', "
            mSQL = mSQL + "   @DtaFim  = '" + Replace(sDataAte, "'", "''") + "', "
            mSQL = mSQL + "   @Salao   = '" + gSalaoCorr + "' , "
            mSQL = mSQL + "   @CodFunc = '" + Replace(nProfissional, "'", "''") + "' "
            Call gSubExecutaSQL(oConn, mSQL)

            mSQL = ""
            ' Reads back the CriaComissao results. ##ApuraTotalServ rows are keyed by
            ' professional, salon, comanda code and service, and ##ApuraTotalPrazoServ is joined
            ' on all four keys for the split by payment form. All joins are LEFT, so a service row
            ' still appears when its comanda, client, service or employee row is missing, with
            ' those columns empty.
            mSQL = mSQL + "SELECT "
            mSQL = mSQL + "   ##ApuraTotalServ.CodFunc, "
            mSQL = mSQL + "   ##ApuraTotalServ.Salao,"
            mSQL = mSQL + "   ##ApuraTotalServ.Codigo,"
            mSQL = mSQL + "   HICDFUNC.Nome AS NomeFunc, "
            mSQL = mSQL + "   HIMVCORP.DATA,"
            mSQL = mSQL + "   HIMVCORP.NOME_CLIEN,"
            mSQL = mSQL + "   STCLIENTE.CodCgcCpf,"
            mSQL = mSQL + "   ##ApuraTotalServ.SERV, "
            mSQL = mSQL + "   HICADSRV.ESPECIFICA, "
            mSQL = mSQL + "   ##ApuraTotalServ.PerCom,"
            mSQL = mSQL + "   ##ApuraTotalServ.VlrTot           AS ValorTotal,"
            ' The vista amount is what remains of the service total after the payment forms not
            ' counted as vista are subtracted. With nPagComVista = 0, VlrTot 100, VlrCre 30,
            ' VlrChq 10, VlrRec 5 and VlrPen 15 give VlrVista 40. With any other value only VlrRec
            ' is subtracted, giving 95. VlrVistaCom is derived the same way from the *Com columns.
            If nPagComVista = 0 Then
                mSQL = mSQL + "   ##ApuraTotalServ.VlrTot -  COALESCE(##ApuraTotalPrazoServ.VlrCre,0) -  COALESCE(##ApuraTotalPrazoServ.VlrChq,0) - COALESCE(##ApuraTotalPrazoServ.VlrRec,0) - COALESCE(##ApuraTotalPrazoServ.VlrPen,0) AS VlrVista ,"
                mSQL = mSQL + "   ##ApuraTotalServ.VlrTotCom -  COALESCE(##ApuraTotalPrazoServ.VlrCreCom,0) -  COALESCE(##ApuraTotalPrazoServ.VlrChqCom,0) - COALESCE(##ApuraTotalPrazoServ.VlrRecCom,0) - COALESCE(##ApuraTotalPrazoServ.VlrPenCom,0) AS VlrVistaCom ,"
            Else
                mSQL = mSQL + "   ##ApuraTotalServ.VlrTot    -  COALESCE(##ApuraTotalPrazoServ.VlrRec,0) AS VlrVista ,"
                mSQL = mSQL + "   ##ApuraTotalServ.VlrTotCom -  COALESCE(##ApuraTotalPrazoServ.VlrRecCom,0) AS VlrVistaCom ,"
            End If
            ' The aliases do not keep the source names: VlrPen is exposed as VlrCaixa, whose
            ' commission feeds the Pendura column, and VlrRec as VlrPendente.
            mSQL = mSQL + "   ##ApuraTotalPrazoServ.VlrCre      AS VlrCartao ,"
            mSQL = mSQL + "   ##ApuraTotalPrazoServ.VlrChq      AS VlrCheque ,  "
            mSQL = mSQL + "   ##ApuraTotalPrazoServ.VlrPen      AS VlrCaixa , "
            mSQL = mSQL + "   ##ApuraTotalPrazoServ.VlrRec      AS VlrPendente ,"
            mSQL = mSQL + "   ##ApuraTotalServ.VlrTotCom        AS ValorTotalCom,"
            mSQL = mSQL + "   ##ApuraTotalPrazoServ.VlrCreCom   AS VlrCartaoCom ,"
            mSQL = mSQL + "   ##ApuraTotalPrazoServ.VlrChqCom   AS VlrChequeCom ,  "
            mSQL = mSQL + "   ##ApuraTotalPrazoServ.VlrPenCom   AS VlrCaixaCom , "
            mSQL = mSQL + "   ##ApuraTotalPrazoServ.VlrRecCom   AS VlrPendenteCom ,"
            ' A service with no matching ##ApuraTotalPrazoServ row gets NULL in every prazo column.
            ' The derived VlrVista columns and the two fee columns treat them as 0.
            mSQL = mSQL + "   COALESCE(##ApuraTotalPrazoServ.TxaCre,0) AS TxaCartao, "
            mSQL = mSQL + "   COALESCE(##ApuraTotalPrazoServ.TxaDeb,0) AS TxaDebito "
            mSQL = mSQL + "FROM "
            mSQL = mSQL + "   ##ApuraTotalServ "
            mSQL = mSQL + "   LEFT JOIN HIMVCORP "
            mSQL = mSQL + "     ON HIMVCORP.Salao  = ##ApuraTotalServ.Salao AND  "
            mSQL = mSQL + "        HIMVCORP.Codigo = ##ApuraTotalServ.Codigo  "
            mSQL = mSQL + "   LEFT JOIN StCliente "
            mSQL = mSQL + "     ON StCliente.CodCli = HIMVCORP.COD_CLI "
            mSQL = mSQL + "   LEFT JOIN HICADSRV "
            mSQL = mSQL + "     ON HICADSRV.CODIGO = ##ApuraTotalServ.SERV "
            mSQL = mSQL + "   LEFT JOIN HICDFUNC "
            mSQL = mSQL + "     ON HICDFUNC.Codigo = ##ApuraTotalServ.CodFunc AND "
            mSQL = mSQL + "        HICDFUNC.Salao  = ##ApuraTotalServ.Salao "
            mSQL = mSQL + "   LEFT JOIN ##ApuraTotalPrazoServ "
            mSQL = mSQL + "     ON ##ApuraTotalPrazoServ.CODFUNC = ##ApuraTotalServ.CODFUNC AND  "
            mSQL = mSQL + "        ##ApuraTotalPrazoServ.SALAO   = ##ApuraTotalServ.SALAO   AND "
            mSQL = mSQL + "        ##ApuraTotalPrazoServ.CODIGO  = ##ApuraTotalServ.CODIGO  AND "
            mSQL = mSQL + "        ##ApuraTotalPrazoServ.SERV    = ##ApuraTotalServ.SERV "
            ' The rendering loop depends on this ordering. Rows of one professional in one salon
            ' must be contiguous, and within them the rows of one comanda, because a group is
            ' closed as soon as any key differs from the previous row. Unsorted rows would split a
            ' group into several headings and totals.
            mSQL = mSQL + "ORDER BY "
            mSQL = mSQL + "   ##ApuraTotalServ.Salao,   "
            mSQL = mSQL + "   ##ApuraTotalServ.CodFunc, "
            mSQL = mSQL + "   ##ApuraTotalServ.Codigo   "

            Dim nContLinha As Integer = 0
            If (gSubOpenDynaset(oConn, mSQL, oRs)) Then
                ' bFimArq is True when there is no current row. This first Read primes it, and
                ' every later Read happens at the end of the inner loop, so both loops stop on the
                ' same flag.
                Dim bFimArq As Boolean = True
                If oRs.Read() Then
                    bFimArq = False
                Else
                    bFimArq = True
                End If

                ' Each pass of this outer loop handles one comanda. It opens a new professional
                ' group if salon or professional changed, writes the comanda heading, and then the
                ' inner loop consumes that comanda's rows.
                While Not bFimArq
                    oRow = New TableRow

                    ' nNumMax is incremented before the professional check, so when a new
                    ' professional starts it already counts the new comanda. For example,
                    ' professional A with 3 comandas reaches 3. The first pass for B makes it 4,
                    ' A's total prints 4 - 1 = 3, and the reset to 1 counts B's first comanda.
                    nNumMax = nNumMax + 1

                    If (sSalao <> gFunMostra(oRs, "Salao", "")) Or (sCodFunc <> gFunMostra(oRs, "CodFunc", "")) Then

                        ' An empty sSalao marks the very first group, which has nothing to close.
                        ' Otherwise the previous professional's total row is appended, its table
                        ' is placed in its DIV and the DIV in Content_scroll, before new controls
                        ' replace them.
                        If sSalao <> "" Then
                            oRow = New TableRow
                            oRow.Attributes.Add("class", "tdTotProf")
                            oCell = New TableCell
                            oRow.Cells.Add(oCell)
                            oCell = New TableCell
                            oRow.Cells.Add(oCell)
                            oCell = New TableCell
                            oCell.Text = "TOTAL PROFISSIONAL (" + Trim(nNumMax - 1) + ")"
                            oCell.Style.Add("text-align", "left")
                            oRow.Cells.Add(oCell)
                            ' The total row mirrors the detail columns of the active layout. With
                            ' nPagComVista = 0 it shows the vista, prazo (card plus cheque) and
                            ' pendura sums and the summed card fee. Otherwise it shows the fatura
                            ' sum only when chkFlaFatura is "true", then an empty % cell and the
                            ' commission sum.
                            If nPagComVista = 0 Then
                                oCell = New TableCell
                                oCell.Text = Format(nSubTotVistaCom, "#,##0.00")
                                oCell.Style.Add("text-align", "right")
                                oRow.Cells.Add(oCell)
                                oCell = New TableCell
                                oCell.Text = Format((nSubTotCartaoCom), "#,##0.00")
                                oCell.Style.Add("text-align", "right")
                                oRow.Cells.Add(oCell)
                                oCell = New TableCell
                                oCell.Text = Format(nSubTotCaixaCom, "#,##0.00")
                                oCell.Style.Add("text-align", "right")
                                oRow.Cells.Add(oCell)
                                oCell = New TableCell
                                oCell.Text = Format(nSubTxaCartao, "0.0000")
                                oCell.Style.Add("text-align", "right")
                                oRow.Cells.Add(oCell)
                            Else
                                If sFlaFatura = "true" Then
                                    oCell = New TableCell
                                    oCell.Text = Format(nSubTotVistaCom, "#,##0.00")
                                    oCell.Style.Add("text-align", "right")
                                    oRow.Cells.Add(oCell)
                                    oCell = New TableCell
                                    oRow.Cells.Add(oCell)
                                Else
                                    oCell = New TableCell
                                    oRow.Cells.Add(oCell)
                                    oCell = New TableCell
                                    oRow.Cells.Add(oCell)
                                End If
                                oCell = New TableCell
                                oCell.Text = Format(nSubTotCartaoCom, "#,##0.00")
                                oCell.Style.Add("text-align", "right")
                                oRow.Cells.Add(oCell)
                            End If
                            oTabRpt.Rows.Add(oRow)
                            oDivRpt.Controls.Add(oTabRpt)
                            Me.Content_scroll.Controls.Add(oDivRpt)
                            nNumMax = 1
                        End If


                        ' Stores the new keys; each following row is compared against them to
                        ' detect the next break.
                        sSalao = gFunMostra(oRs, "Salao", "")
                        sCodFunc = gFunMostra(oRs, "CodFunc", "")

                        ' Each professional gets its own DIV, with the PageBreak class, and its
                        ' own table.
                        oDivRpt = New HtmlGenericControl("DIV")
                        oDivRpt.Attributes.Add("class", "PageBreak")

                        oTabRpt = New Table
                        oTabRpt.CssClass = "tblDetalhe"
                        oTabRpt.CellPadding = 0
                        oTabRpt.CellSpacing = 0
                        oTabRpt.Width = Unit.Percentage(100)
                        oTabRpt.BorderWidth = Unit.Pixel(0)
                        oTabRpt.HorizontalAlign = HorizontalAlign.Center

                        ' With nPagComVista = 0 the header has seven columns, and it is written
                        ' only when nParComissao is 0. With any other nPagComVista value it has
                        ' six columns, where the Fatura and % headings are filled only for
                        ' chkFlaFatura = "true" and left blank otherwise, so the cell count stays
                        ' the same.
                        If nPagComVista = 0 Then
                            If nParComissao = 0 Then

                                Dim oColumn As TableCell
                                '----------------------
                                '-- Monta Cabeçalho ----
                                '----------------------
                                Dim oLine As New TableRow
                                ' Setting TableSection to TableHeader makes the row render in the
                                ' table's thead section instead of its body.
                                oLine.TableSection = TableRowSection.TableHeader
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(96) + "px")
                                oColumn.Text = "Data"
                                oLine.Cells.Add(oColumn)
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(120) + "px")
                                oColumn.Text = "Codigo"
                                oLine.Cells.Add(oColumn)
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(240) + "px")
                                oColumn.Text = "Descrição"
                                oLine.Cells.Add(oColumn)
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(96) + "px")
                                oColumn.Text = "Comissão<br>Vista"
                                oLine.Cells.Add(oColumn)
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(96) + "px")
                                oColumn.Text = "Comissão<br>Prazo"
                                oLine.Cells.Add(oColumn)
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(96) + "px")
                                oColumn.Text = "Comissão<br>Pendura"
                                oLine.Cells.Add(oColumn)
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(96) + "px")
                                oColumn.Text = "Taxa<br>Cartão"
                                oLine.Cells.Add(oColumn)
                                oTabRpt.Rows.Add(oLine)
                                '----------------------
                            End If
                        Else
                            Dim oColumn As TableCell
                            '----------------------
                            '-- Monta Cabeçalho ----
                            '----------------------
                            Dim oLine As New TableHeaderRow
                            oLine.TableSection = TableRowSection.TableHeader
                            oColumn = New TableCell
                            oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                            oColumn.Style.Add("width", Trim(96) + "px")
                            oColumn.Text = "Data"
                            oLine.Cells.Add(oColumn)
                            oColumn = New TableCell
                            oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                            oColumn.Style.Add("width", Trim(120) + "px")
                            oColumn.Text = "Codigo"
                            oLine.Cells.Add(oColumn)
                            oColumn = New TableCell
                            oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                            oColumn.Style.Add("width", Trim(240) + "px")
                            oColumn.Text = "Descrição"
                            oLine.Cells.Add(oColumn)
                            If sFlaFatura = "true" Then
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(96) + "px")
                                oColumn.Text = "Fatura"
                                oLine.Cells.Add(oColumn)
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(60) + "px")
                                oColumn.Text = "%"
                                oLine.Cells.Add(oColumn)
                            Else
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(96) + "px")
                                oColumn.Text = ""
                                oLine.Cells.Add(oColumn)
                                oColumn = New TableCell
                                oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                                oColumn.Style.Add("width", Trim(60) + "px")
                                oColumn.Text = ""
                                oLine.Cells.Add(oColumn)
                            End If
                            oColumn = New TableCell
                            oColumn.Attributes.Add("class", "tblDetCab tbCenter")
                            oColumn.Style.Add("width", Trim(96) + "px")
                            oColumn.Text = "Comissão"
                            oLine.Cells.Add(oColumn)
                            oTabRpt.Rows.Add(oLine)
                            '----------------------
                        End If


                        ' Professional heading row: two empty cells under Data and Codigo, then
                        ' the HTML-encoded name spanning the remaining columns, with a span that
                        ' depends on the layout.
                        oRow = New TableRow
                        oRow.Attributes.Add("class", "tdHeadProf")
                        oCell = New TableCell
                        oRow.Cells.Add(oCell)
                        oCell = New TableCell
                        oRow.Cells.Add(oCell)
                        oCell = New TableCell
                        oCell.Text = "Profissional : " + HttpUtility.HtmlEncode(gFunMostra(oRs, "NomeFunc", ""))
                        If nPagComVista = 0 Then
                            oCell.ColumnSpan = 6
                        Else
                            oCell.ColumnSpan = 5
                        End If
                        oCell.Style.Add("text-align", "left")
                        oRow.Cells.Add(oCell)
                        oTabRpt.Rows.Add(oRow)

                        ' A new professional restarts its subtotals at zero. sCodigo is cleared so
                        ' the first comanda gets its heading even if its code equals the last
                        ' comanda of the previous professional.
                        nSubTotVistaCom = 0
                        nSubTotCartaoCom = 0
                        nSubTotCaixaCom = 0
                        nSubTxaCartao = 0

                        sCodigo = ""
                    End If

                    ' A comanda heading is written once per change of code, with the date
                    ' formatted dd/MM/yy, the code and the client name. The comanda totals are
                    ' reset here for the rows that follow.
                    If sCodigo <> gFunMostra(oRs, "Codigo", "") Then
                        sCodigo = gFunMostra(oRs, "Codigo", "")
                        oRow = New TableRow
                        oRow.Attributes.Add("class", "tdHeadElradex")
                        oCell = New TableCell
                        oCell.Text = Format(gFunMostra(oRs, "DATA", ""), "dd/MM/yy")
                        oCell.Style.Add("text-align", "center")
                        oRow.Cells.Add(oCell)
                        oCell = New TableCell
                        oCell.Text = HttpUtility.HtmlEncode(gFunMostra(oRs, "Codigo", ""))
                        oCell.Style.Add("text-align", "center")
                        oRow.Cells.Add(oCell)
                        oCell = New TableCell
                        oCell.Text = HttpUtility.HtmlEncode(gFunMostra(oRs, "NOME_CLIEN", ""))
                        If nPagComVista = 0 Then
                            oCell.ColumnSpan = 6
                        Else
                            oCell.ColumnSpan = 5
                        End If
                        oCell.Style.Add("text-align", "left")
                        oRow.Cells.Add(oCell)
                        oTabRpt.Rows.Add(oRow)

                        nTotVistaCom = 0
                        nTotCartaoCom = 0
                        nTotCaixaCom = 0
                        nTxaCartao = 0
                    End If

                    ' Consumes consecutive rows of the open comanda. The key check comes first, so
                    ' on entry the current row matches the keys just set. The loop leaves without
                    ' reading when a row belongs to another comanda or professional, and that row
                    ' is then handled by the next outer pass.
                    While Not bFimArq

                        If (sSalao <> gFunMostra(oRs, "SALAO", "")) Or (sCodFunc <> gFunMostra(oRs, "CodFunc", "")) Or (sCodigo <> gFunMostra(oRs, "Codigo", "")) Then
                            Exit While
                        End If

                        ' Each row adds to both the professional subtotal and the comanda total.
                        ' Card and cheque commissions are summed into the single prazo figure, and
                        ' credit and debit fees into the single card-fee figure. For example,
                        ' VlrCartaoCom 3.00 plus VlrChequeCom 1.50 adds 4.50.
                        If nPagComVista = 0 Then
                            nSubTotVistaCom = nSubTotVistaCom + gFunMostra(oRs, "VlrVistaCom", 0)
                            nSubTotCartaoCom = nSubTotCartaoCom + gFunMostra(oRs, "VlrCartaoCom", 0) + gFunMostra(oRs, "VlrChequeCom", 0)
                            nSubTotCaixaCom = nSubTotCaixaCom + gFunMostra(oRs, "VlrCaixaCom", 0)
                            nSubTxaCartao = nSubTxaCartao + gFunMostra(oRs, "TxaCartao", 0) + gFunMostra(oRs, "TxaDebito", 0)

                            nTotVistaCom = nTotVistaCom + gFunMostra(oRs, "VlrVistaCom", 0)
                            nTotCartaoCom = nTotCartaoCom + gFunMostra(oRs, "VlrCartaoCom", 0) + gFunMostra(oRs, "VlrChequeCom", 0)
                            nTotCaixaCom = nTotCaixaCom + gFunMostra(oRs, "VlrCaixaCom", 0)
                            nTxaCartao = nTxaCartao + gFunMostra(oRs, "TxaCartao", 0) + gFunMostra(oRs, "TxaDebito", 0)
                        Else
                            ' In this layout the variables keep their names but change meaning.
                            ' The *VistaCom totals hold the vista amount shown under Fatura, and
                            ' the *CartaoCom totals hold the vista commission. The Caixa and fee
                            ' totals stay at zero and are not shown.
                            nSubTotVistaCom = nSubTotVistaCom + gFunMostra(oRs, "VlrVista", 0)
                            nSubTotCartaoCom = nSubTotCartaoCom + gFunMostra(oRs, "VlrVistaCom", 0)
                            nTotVistaCom = nTotVistaCom + gFunMostra(oRs, "VlrVista", 0)
                            nTotCartaoCom = nTotCartaoCom + gFunMostra(oRs, "VlrVistaCom", 0)
                        End If

                        ' One detail row per service: an empty Data cell, the HTML-encoded service
                        ' code and description, then the layout's values, with amounts in #,##0.00
                        ' and fees in 0.0000.
                        oRow = New TableRow
                        oRow.Attributes.Add("class", "tdDetElradex")
                        nContLinha += 1
                        oCell = New TableCell
                        oRow.Cells.Add(oCell)
                        oCell = New TableCell
                        oCell.Text = HttpUtility.HtmlEncode(gFunMostra(oRs, "SERV", ""))
                        oCell.Style.Add("text-align", "center")
                        oRow.Cells.Add(oCell)
                        oCell = New TableCell
                        oCell.Text = HttpUtility.HtmlEncode(gFunMostra(oRs, "ESPECIFICA", ""))
                        oCell.Style.Add("text-align", "left")
                        oRow.Cells.Add(oCell)
                        If nPagComVista = 0 Then
                            oCell = New TableCell
                            oCell.Text = Format(gFunMostra(oRs, "VlrVistaCom", 0), "#,##0.00")
                            oCell.Style.Add("text-align", "right")
                            oRow.Cells.Add(oCell)
                            oCell = New TableCell
                            oCell.Text = Format(gFunMostra(oRs, "VlrCartaoCom", 0) + gFunMostra(oRs, "VlrChequeCom", 0), "#,##0.00")
                            oCell.Style.Add("text-align", "right")
                            oRow.Cells.Add(oCell)
                            oCell = New TableCell
                            oCell.Text = Format(gFunMostra(oRs, "VlrCaixaCom", 0), "#,##0.00")
                            oCell.Style.Add("text-align", "right")
                            oRow.Cells.Add(oCell)
                            oCell = New TableCell
                            oCell.Text = Format(gFunMostra(oRs, "TxaCartao", 0) + gFunMostra(oRs, "TxaDebito", 0), "0.0000")
                            oCell.Style.Add("text-align", "right")
                            oRow.Cells.Add(oCell)
                        Else
                            ' When chkFlaFatura is not "true", two empty right-aligned cells stand
                            ' in for Fatura and %, keeping the commission in the same column as
                            ' the header.
                            If sFlaFatura = "true" Then
                                oCell = New TableCell
                                oCell.Text = Format(gFunMostra(oRs, "VlrVista", 0), "#,##0.00")
                                oCell.Style.Add("text-align", "right")
                                oRow.Cells.Add(oCell)
                                oCell = New TableCell
                                oCell.Text = Format(gFunMostra(oRs, "PerCom", 0), "0.00")
                                oCell.Style.Add("text-align", "right")
                                oRow.Cells.Add(oCell)
                            Else
                                oCell = New TableCell
                                oCell.Style.Add("text-align", "right")
                                oRow.Cells.Add(oCell)
                                oCell = New TableCell
                                oCell.Style.Add("text-align", "right")
                                oRow.Cells.Add(oCell)
                            End If
                            oCell = New TableCell
                            oCell.Text = Format(gFunMostra(oRs, "VlrVistaCom", 0), "#,##0.00")
                            oCell.Style.Add("text-align", "right")
                            oRow.Cells.Add(oCell)
                        End If

                        oTabRpt.Rows.Add(oRow)

                        ' Rows advance only here; at end of data bFimArq ends this loop and then
                        ' the outer one.
                        If oRs.Read() Then
                            bFimArq = False
                        Else
                            bFimArq = True
                        End If

                    End While

                    ' Closes the comanda with its totals. This runs after every inner loop,
                    ' whether it ended on a key change or on the last row.
                    oRow = New TableRow
                    oRow.Attributes.Add("class", "tdTotElradex")
                    oCell = New TableCell
                    oRow.Cells.Add(oCell)
                    oCell = New TableCell
                    oRow.Cells.Add(oCell)
                    oCell = New TableCell
                    oCell.Text = "TOTAL COMANDA"
                    oCell.Style.Add("text-align", "left")
                    oRow.Cells.Add(oCell)
                    If nPagComVista = 0 Then
                        oCell = New TableCell
                        oCell.Text = Format(nTotVistaCom, "#,##0.00")
                        oCell.Style.Add("text-align", "right")
                        oRow.Cells.Add(oCell)
                        oCell = New TableCell
                        oCell.Text = Format((nTotCartaoCom), "#,##0.00")
                        oCell.Style.Add("text-align", "right")
                        oRow.Cells.Add(oCell)
                        oCell = New TableCell
                        oCell.Text = Format(nTotCaixaCom, "#,##0.00")
                        oCell.Style.Add("text-align", "right")
                        oRow.Cells.Add(oCell)
                        oCell = New TableCell
                        oCell.Text = Format(nTxaCartao, "0.0000")
                        oCell.Style.Add("text-align", "right")
                        oRow.Cells.Add(oCell)
                    Else
                        If sFlaFatura = "true" Then
                            oCell = New TableCell
                            oCell.Text = Format(nTotVistaCom, "#,##0.00")
                            oCell.Style.Add("text-align", "right")
                            oRow.Cells.Add(oCell)
                            ' PerCom is not totalled, so the % cell stays empty in total rows.
                            oCell = New TableCell
                            oRow.Cells.Add(oCell)
                        Else
                            oCell = New TableCell
                            oRow.Cells.Add(oCell)
                            oCell = New TableCell
                            oRow.Cells.Add(oCell)
                        End If
                        oCell = New TableCell
                        oCell.Text = Format(nTotCartaoCom, "#,##0.00")
                        oCell.Style.Add("text-align", "right")
                        oRow.Cells.Add(oCell)
                    End If

                    oTabRpt.Rows.Add(oRow)

                End While

                ' The reader is closed before the COMMIT because the connection cannot run another
                ' command while a SqlDataReader is open on it.
                oRs.Close()

            End If
            ' The commit also runs when gSubOpenDynaset returned False, ending the transaction
            ' begun before CriaComissao either way.
            gSubExecutaSQL(oConn, "COMMIT TRANSACTION")

            ' Total for the last professional, which no key change closed. nNumMax is printed as
            ' is, because no later comanda has incremented it.
            oRow = New TableRow
            oRow.Attributes.Add("class", "tdTotProf")
            oCell = New TableCell
            oRow.Cells.Add(oCell)
            oCell = New TableCell
            oRow.Cells.Add(oCell)
            oCell = New TableCell
            oCell.Text = "TOTAL PROFISSIONAL (" + Trim(nNumMax) + ")"
            oCell.Style.Add("text-align", "left")
            oRow.Cells.Add(oCell)
            If nPagComVista = 0 Then
                oCell = New TableCell
                oCell.Text = Format(nSubTotVistaCom, "#,##0.00")
                oCell.Style.Add("text-align", "right")
                oRow.Cells.Add(oCell)
                oCell = New TableCell
                oCell.Text = Format(nSubTotCartaoCom, "#,##0.00")
                oCell.Style.Add("text-align", "right")
                oRow.Cells.Add(oCell)
                oCell = New TableCell
                oCell.Text = Format(nSubTotCaixaCom, "#,##0.00")
                oCell.Style.Add("text-align", "right")
                oRow.Cells.Add(oCell)
                oCell = New TableCell
                oCell.Text = Format(nSubTxaCartao, "0.0000")
                oCell.Style.Add("text-align", "right")
                oRow.Cells.Add(oCell)
            Else
                If sFlaFatura = "true" Then
                    oCell = New TableCell
                    oCell.Text = Format(nSubTotVistaCom, "#,##0.00")
                    oCell.Style.Add("text-align", "right")
                    oRow.Cells.Add(oCell)
                    oCell = New TableCell
                    oRow.Cells.Add(oCell)
                Else
                    oCell = New TableCell
                    oRow.Cells.Add(oCell)
                    oCell = New TableCell
                    oRow.Cells.Add(oCell)
                End If
                oCell = New TableCell
                oCell.Text = Format(nSubTotCartaoCom, "#,##0.00")
                oCell.Style.Add("text-align", "right")
                oRow.Cells.Add(oCell)
            End If
            oTabRpt.Rows.Add(oRow)

            ' The last table and DIV are attached here; earlier ones were attached at each
            ' professional change.
            oDivRpt.Controls.Add(oTabRpt)
            Me.Content_scroll.Controls.Add(oDivRpt)

            ' The results panel is made visible only after the whole report has been built.
            PnlContent2.Visible = True
        Else
            '----------------------------
            '== Falha na conexão com BD
            '----------------------------
            pnlErro.Visible = True
            ' On connection failure no report is built; only the error panel is shown, with gsErro
            ' as its text.
            lblErro.Text = gsErro
        End If
        Finally
            ' Disposing in Finally closes the connection on every path, including when an
            ' exception leaves mid-report.
            oConn.Dispose()
        End Try

    End Sub

End Class
