''' <summary>
''' Builds a commission report for professionals over a date range, with one printable block per
''' professional. Page_Load turns away a session with an empty user id. On a postback it calls
''' mSubCarregaTela, which opens the database with the session credentials, picks a report mode from
''' stored parameters and passes the open connection to gSubImprimeComiss. That method and
''' gSubImprimeComissVista both read the dates and the professional from the query string, run
''' CriaComissao to fill global temporary tables, and read a grouped SELECT over those tables inside
''' one transaction. Each walks the sorted rows with a control break per professional, adds a DIV
''' with a header, a name banner, detail rows and a totals row to Content_scroll, and commits after
''' the reader is closed.
''' </summary>
Public Class frmComissaoProf_content
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request. The session check comes first, so a session without a user id never
    ''' reaches the database. The report is built only on a postback, while Timer1 is switched on
    ''' for the first request and off on every postback after it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' An empty user id leaves a message and a return address in the session for the error
        ' page. The browser is then sent there through the parent document, so a copy of this page
        ' shown inside a frame replaces its whole container and not just the frame.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            ' The move to the error page happens in the browser, through the body's onload
            ' attribute, once the response has loaded. Exit Sub stops the rest of Page_Load, so no
            ' report is built for this request.
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub

        End If

        ' The first request renders no report rows; they are only added on a later postback.
        If IsPostBack Then
            Call mSubCarregaTela()
        End If
        ' Timer1 is on only for the first response and off on every postback, so it is enabled on
        ' exactly the requests that build no report.
        Timer1.Enabled = Not IsPostBack

    End Sub
    ''' <summary>
    ''' Opens a connection with the user and password kept in the session, chooses the report mode
    ''' and builds the report on that connection. If the connection cannot be opened, the error
    ''' panel shows the text gSubAbreDatabase left in gsErro and no report is built.
    ''' </summary>
    Private Sub mSubCarregaTela()
        Dim DbSis As New SqlClient.SqlConnection

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), DbSis) Then
            Dim lComVista, lModo, lFlaZen As Integer
            Dim lMsgRet As String = ""
            Dim TblSis As SqlClient.SqlDataReader = Nothing
            Dim SqlSistemaQuarentena As String


            ' Each parameter goes through Val, so a stored value that does not begin with a number
            ' counts as 0. For gnParRelComissao, 0 is the value that sends the choice through
            ' gnFlaZen below.
            lComVista = Val(gFunPegaParametroSQL(DbSis, "gnParComVista", "0"))

            lModo = Val(gFunPegaParametroSQL(DbSis, "gnParRelComissao", "0"))
            lFlaZen = Val(gFunPegaParametroSQL(DbSis, "gnFlaZen", "0"))

            ' A gnParRelComissao of 0 becomes mode 4 when gnFlaZen is 1 and mode 1 otherwise; any
            ' other value is passed on unchanged. For example, 0 with gnFlaZen 1 gives mode 4, 0
            ' with gnFlaZen 0 gives mode 1, and 2 gives mode 2 whatever gnFlaZen holds. So from
            ' here gSubImprimeComiss never receives 0.
            If lModo = 0 Then
                If lFlaZen = 1 Then
                    Call gSubImprimeComiss(DbSis, 4)
                Else
                    Call gSubImprimeComiss(DbSis, 1)
                End If
            Else
                Call gSubImprimeComiss(DbSis, lModo)
            End If

            ' The content panel is shown after gSubImprimeComiss has added every professional's
            ' block and committed its transaction. The connection is closed only after that.
            PnlContent2.Visible = True
            DbSis.Close()
        Else
            ' The error panel and the content panel are shown in opposite branches, so a request
            ' shows one or the other.
            pnlErro.Visible = True
            lblErro.Text = gsErro

        End If
    End Sub
    ''' <summary>
    ''' Builds the report for one mode on a connection the caller has opened and still owns. Modes
    ''' 0, 1, 2 and 4 each have their own SELECT columns, header row, banner span, detail row layout
    ''' and totals row. Any other mode reads the columns of the non-4 SELECT but gets no header, no
    ''' detail rows and no totals, only a name banner per professional. The method opens and commits
    ''' its own transaction on vDbSys.
    ''' </summary>
    Public Sub gSubImprimeComiss(ByVal vDbSys As SqlClient.SqlConnection, ByVal vModo As Integer)
        Dim TblSis As SqlClient.SqlDataReader = Nothing
        Dim lTable As Table
        Dim lCell As TableCell
        Dim lCodFunc, lNome, lNumOS, lSalao, lServ As String
        Dim lDiv As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim lDataDe, lDataAte, lStrTit As String
        Dim lRow As TableRow
        Dim Ln As Integer
        Dim lComVista, lItem As String
        Dim VlrTotal, VlrTot As Decimal
        Dim VlrVistaCom, VlrPrazoCom, VlrPrazoComPos, VlrTotalCom As Decimal
        Dim VlCrecCom, VlDebCom, VlCheqCom, VlCaixaCom, VlRecCom As Decimal
        Dim VlrDesEstac As Decimal

        ' The accumulators are zeroed here and again for each professional in the loop below, so
        ' each totals row holds that professional's rows only.
        VlrDesEstac = 0
        VlrVistaCom = 0
        VlrPrazoCom = 0
        VlrTotal = 0
        VlCheqCom = 0
        VlRecCom = 0

        VlCrecCom = 0
        VlrTot = 0
        VlrPrazoComPos = 0
        VlCaixaCom = 0

        ' DataDe and DataAte must be dd/mm/yyyy text, because the Mid calls below take the year
        ' from position 7 and the day from position 1. cboProfiss is the professional code handed
        ' to CriaComissao.
        lDataDe = Request.QueryString("DataDe")
        lDataAte = Request.QueryString("DataAte")
        lCodFunc = Request.QueryString("cboProfiss")
        lStrTit = ""
        lDiv = New System.Web.UI.HtmlControls.HtmlGenericControl("DIV")

        lTable = New Table()
        lRow = New TableRow()
        lCell = New TableCell()

        ' The title is built before the dates are reordered, so it shows them exactly as they came
        ' in the query string.
        lStrTit = "Comissão - Profissional: " &
                "Período de " & lDataDe & " até " & lDataAte
        Me.header_print.InnerText = lStrTit

        ' Reorders dd/mm/yyyy into yyyymmdd: for the input AB/CD/EFGH, Mid(7,4) gives EFGH,
        ' Mid(4,2) gives CD and Mid(1,2) gives AB, so the result is EFGHCDAB. A shorter or
        ' differently laid out string gives a shorter or shuffled result rather than an error,
        ' because Mid returns whatever characters exist from the start position.
        lDataDe = Mid(lDataDe, 7, 4) & Mid(lDataDe, 4, 2) & Mid(lDataDe, 1, 2)
        lDataAte = Mid(lDataAte, 7, 4) & Mid(lDataAte, 4, 2) & Mid(lDataAte, 1, 2)

        Dim SqlCriaComissao As String
        SqlCriaComissao = ""
        SqlCriaComissao &= "EXEC CriaComissao "
        ' Each value is wrapped in single quotes with every embedded quote doubled, so a'b is sent
        ' as a''b and stays one SQL string literal.
        SqlCriaComissao &= "   @DtaIni  = '" & Replace(lDataDe, "'", "''") & "', "
        SqlCriaComissao &= "   @DtaFim  = '" & Replace(lDataAte, "'", "''") & "', "
        SqlCriaComissao &= "   @Salao   = '" & gSalaoCorr & "' , "
        SqlCriaComissao &= "   @CodFunc = '" & Replace(lCodFunc, "'", "''") & "' "

        ' CriaComissao has to run before the SELECT below, on the same vDbSys, because that query
        ' reads ##ApuraTotalServ, ##ApuraTotalPrazoServ and ##ApuraTotalPrazoServAnt.
        ' CriaComissao fills global temporary tables, shared by every connection: it runs in
        ' one transaction with the reading below, so another run waits until this one has read them.
        gSubExecutaSQL(vDbSys, "BEGIN TRANSACTION")
        gSubExecutaSQL(vDbSys, SqlCriaComissao)


        Dim SQLTemp As String
        SQLTemp = ""

        ' Every mode groups by professional and service and returns CodFunc, Salao, Serv, NOME,
        ' ESPECIFICA and Qtde. The value columns after them depend on the mode and are read back
        ' by name through gFunMostra in the loop, so a column renamed here has to be renamed there
        ' too.
        SQLTemp &= "SELECT  "
        SQLTemp &= "   HICDFUNC.CODIGO AS CodFunc,  "
        SQLTemp &= "   HICDFUNC.SALAO  AS Salao, "
        SQLTemp &= "   HICADSRV.CODIGO AS Serv, "
        SQLTemp &= "   HICDFUNC.NOME , "
        SQLTemp &= "   HICADSRV.ESPECIFICA,  "
        SQLTemp &= "   SUM(##ApuraTotalServ.QtdServ)           AS Qtde ,  "
        ' Mode 4 sums the plain amounts VlrTot, VlrCre and VlrDeb, not the ...Com columns the
        ' other modes use. VlrVistaCom2 is what is left of VlrTot after credit and debit: a row
        ' with VlrTot 200, VlrCre 60 and VlrDeb 40 gives 100.
        If vModo = 4 Then
            SQLTemp &= "   SUM(##ApuraTotalServ.VlrTot)          AS ValorTotal, "
            SQLTemp &= "   SUM(##ApuraTotalServ.VlrTotCom)       AS ValorTotalCom, "
            SQLTemp &= "   SUM(##ApuraTotalServ.VlrDesEstac)     AS VlrDesEstac, "
            SQLTemp &= "   SUM(##ApuraTotalPrazoServ.VlrCre)     AS VlrCartaoCom, "
            ' Each term in these sums comes from a LEFT JOIN. When a joined table has no match for
            ' an item, the whole expression is NULL for that row and SUM skips it instead of
            ' counting the missing part as zero.
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalServ.VlrTot -  "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrCre -  "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrDeb   "
            SQLTemp &= "   )) AS VlrVistaCom2, "
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrCre "
            SQLTemp &= "   )) AS VlrCreCom, "
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrDeb "
            SQLTemp &= "   )) AS VlrDebCom, "
            SQLTemp &= "   SUM(( "
            ' In mode 4, VlrPrazoCom adds the credit, cheque and pending receipts from
            ' ##ApuraTotalPrazoServAnt, and VlrPrazoComPos adds credit and cheque from
            ' ##ApuraTotalPrazoServ. Both appear only in the zero filter of the mode 4 loop, not
            ' in its cells.
            SQLTemp &= "      ##ApuraTotalPrazoServAnt.RecVlrCre + "
            SQLTemp &= "      ##ApuraTotalPrazoServAnt.RecVlrChq + "
            SQLTemp &= "      ##ApuraTotalPrazoServAnt.RecVlrPen "
            SQLTemp &= "   ))  AS VlrPrazoCom,  "
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrCre + "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrChq "
            SQLTemp &= "   ))  AS VlrPrazoComPos "
        Else
            If vModo = 2 Then
                ' Mode 2 takes received and pending amounts out of both the total and the
                ' commission. SUM(VlrTot) 500 less SUM(VlrRec) 120 less SUM(VlrPen) 80 gives
                ' ValorTotal 300. If any of the three sums is NULL, the result is NULL as well.
                SQLTemp &= "   SUM(##ApuraTotalServ.VlrTot)    - SUM(##ApuraTotalPrazoServ.VlrRec) - SUM(##ApuraTotalPrazoServ.VlrPen)       AS ValorTotal, "
                SQLTemp &= "   SUM(##ApuraTotalServ.VlrTotCom) - SUM(##ApuraTotalPrazoServ.VlrRecCom) - SUM(##ApuraTotalPrazoServ.VlrPenCom) AS ValorTotalCom, "
                SQLTemp &= "   SUM(##ApuraTotalPrazoServ.VlrCreCom)    AS VlrCartaoCom, "
            Else
                ' Modes 0, 1 and any other non-4 value take the gross total and commission here.
                ' Everything from VlrChequeCom down is shared by all non-4 modes.
                SQLTemp &= "   SUM(##ApuraTotalServ.VlrTot)      AS ValorTotal, "
                SQLTemp &= "   SUM(##ApuraTotalServ.VlrTotCom)         AS ValorTotalCom, "
                SQLTemp &= "   SUM(##ApuraTotalPrazoServ.VlrCreCom)    AS VlrCartaoCom, "
            End If
            SQLTemp &= "   SUM(##ApuraTotalPrazoServ.VlrChqCom)    AS VlrChequeCom, "
            SQLTemp &= "   SUM(##ApuraTotalPrazoServ.VlrPenCom)    AS VlrCaixaCom, "
            ' VlrVistaCom is the commission left after card, cheque, pending and received
            ' commission are taken out. A row with 100, 20, 10, 5 and 5 gives 60.
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalServ.VlrTotCom -  "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrCreCom -  "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrChqCom - "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrPenCom -   "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrRecCom "
            SQLTemp &= "   )) AS VlrVistaCom, "
            ' VlrVistaCom2 subtracts only credit and debit commission. In the non-4 modes the loop
            ' reads it only to fill the query; modes 0 and 1 show VlrVistaCom instead.
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalServ.VlrTotCom -  "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrCreCom -  "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrDebCom   "
            SQLTemp &= "   )) AS VlrVistaCom2, "
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrCreCom "
            SQLTemp &= "   )) AS VlrCreCom, "
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrDebCom "
            SQLTemp &= "   )) AS VlrDebCom, "
            ' VlrPrazoCom is commission received in this period on earlier sales, taken from
            ' ##ApuraTotalPrazoServAnt. VlrPrazoComPos is card plus cheque commission on this
            ' period's sales, taken from ##ApuraTotalPrazoServ.
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalPrazoServAnt.RecVlrCreCom + "
            SQLTemp &= "      ##ApuraTotalPrazoServAnt.RecVlrChqCom + "
            SQLTemp &= "      ##ApuraTotalPrazoServAnt.RecVlrPenCom "
            SQLTemp &= "   ))  AS VlrPrazoCom,  "
            SQLTemp &= "   SUM(( "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrCreCom + "
            SQLTemp &= "      ##ApuraTotalPrazoServ.VlrChqCom "
            SQLTemp &= "   ))  AS VlrPrazoComPos, "
            ' TxaDebito and TxaCartao feed the fee columns of modes 1 and 2. The ...Ant columns
            ' and TxaCartaoAnt are not read by any branch of the loop.
            SQLTemp &= "   SUM(##ApuraTotalPrazoServAnt.RecVlrCreCom) AS VlrCartaoComAnt, "
            SQLTemp &= "   SUM(##ApuraTotalPrazoServAnt.RecVlrChqCom) AS VlrChequeComAnt,"
            SQLTemp &= "   SUM(##ApuraTotalPrazoServAnt.RecVlrPenCom) AS VlrCaixaComAnt,  "
            SQLTemp &= "   SUM(##ApuraTotalPrazoServAnt.RecTxaCre)    AS TxaCartaoAnt,  "
            SQLTemp &= "   SUM(##ApuraTotalPrazoServ.TxaDeb) AS TxaDebito,  "
            SQLTemp &= "   SUM(##ApuraTotalPrazoServ.TxaCre) AS TxaCartao  "
        End If
        ' HIMVITEM is joined to each temporary table on salon, item code and service, to HICDFUNC
        ' on salon and professional code, and to HICADSRV on service code. The professional and
        ' service columns in the output therefore come from the item's own CODFUNC and SERV.
        SQLTemp &= "FROM  "
        SQLTemp &= "   HIMVITEM"
        SQLTemp &= "   LEFT JOIN ##ApuraTotalServ  "
        SQLTemp &= "     ON ##ApuraTotalServ.SALAO   = HIMVITEM.SALAO   AND  "
        SQLTemp &= "        ##ApuraTotalServ.CODIGO  = HIMVITEM.CODIGO AND   "
        SQLTemp &= "        ##ApuraTotalServ.SERV    = HIMVITEM.SERV "
        SQLTemp &= "   LEFT JOIN ##ApuraTotalPrazoServ "
        SQLTemp &= "     ON ##ApuraTotalPrazoServ.SALAO   = HIMVITEM.SALAO   AND  "
        SQLTemp &= "        ##ApuraTotalPrazoServ.CODIGO  = HIMVITEM.CODIGO AND   "
        SQLTemp &= "        ##ApuraTotalPrazoServ.SERV    = HIMVITEM.SERV "
        SQLTemp &= "   LEFT JOIN ##ApuraTotalPrazoServAnt "
        SQLTemp &= "     ON ##ApuraTotalPrazoServAnt.SALAO   = HIMVITEM.SALAO   AND  "
        SQLTemp &= "        ##ApuraTotalPrazoServAnt.CODIGO  = HIMVITEM.CODIGO AND   "
        SQLTemp &= "        ##ApuraTotalPrazoServAnt.SERV    = HIMVITEM.SERV "
        SQLTemp &= "   LEFT JOIN HICDFUNC "
        SQLTemp &= "      ON HICDFUNC.SALAO  = HIMVITEM.SALAO     AND "
        SQLTemp &= "         HICDFUNC.Codigo = HIMVITEM.CODFUNC "
        SQLTemp &= "   LEFT JOIN HICADSRV "
        SQLTemp &= "      ON HICADSRV.Codigo = HIMVITEM.SERV "
        ' Keeps only items found in at least one temporary table. In mode 2 the
        ' ##ApuraTotalPrazoServ test is left out, so an item present only in that table is not
        ' listed.
        SQLTemp &= "WHERE  "
        SQLTemp &= "      EXISTS ( "
        SQLTemp &= "         SELECT "
        SQLTemp &= "            * "
        SQLTemp &= "         From "
        SQLTemp &= "            ##ApuraTotalServ A "
        SQLTemp &= "         Where "
        SQLTemp &= "            A.SALAO  = HIMVITEM.SALAO  AND "
        SQLTemp &= "            A.CODIGO = HIMVITEM.CODIGO AND "
        SQLTemp &= "            A.Serv = HIMVITEM.Serv "
        SQLTemp &= "              ) OR "
        ' Each EXISTS before the last ends with OR, and the ##ApuraTotalPrazoServAnt test comes
        ' last with none. Dropping this middle clause in mode 2 therefore still leaves a valid
        ' condition.
        If vModo <> 2 Then
            SQLTemp &= "      EXISTS ( "
            SQLTemp &= "         SELECT "
            SQLTemp &= "            * "
            SQLTemp &= "         From "
            SQLTemp &= "            ##ApuraTotalPrazoServ A "
            SQLTemp &= "         Where "
            SQLTemp &= "            A.SALAO  = HIMVITEM.SALAO  AND "
            SQLTemp &= "            A.CODIGO = HIMVITEM.CODIGO AND "
            SQLTemp &= "            A.Serv = HIMVITEM.Serv "
            SQLTemp &= "              ) OR "
        End If
        SQLTemp &= "      EXISTS ( "
        SQLTemp &= "         SELECT "
        SQLTemp &= "            * "
        SQLTemp &= "         From "
        SQLTemp &= "            ##ApuraTotalPrazoServAnt A "
        SQLTemp &= "         Where "
        SQLTemp &= "            A.SALAO  = HIMVITEM.SALAO  AND "
        SQLTemp &= "            A.CODIGO = HIMVITEM.CODIGO AND "
        SQLTemp &= "            A.Serv = HIMVITEM.Serv "
        SQLTemp &= "              ) "
        ' Sorting by salon, then professional code, then service keeps each professional's rows
        ' together. The control break in the loop depends on this, so the ORDER BY and the break
        ' test must change together.
        SQLTemp &= "GROUP BY "
        SQLTemp &= "   HICDFUNC.CODIGO ,  "
        SQLTemp &= "   HICDFUNC.SALAO  , "
        SQLTemp &= "   HICADSRV.CODIGO , "
        SQLTemp &= "   HICDFUNC.NOME , "
        SQLTemp &= "   HICADSRV.ESPECIFICA "
        SQLTemp &= "ORDER BY  "
        SQLTemp &= "   HICDFUNC.SALAO, "
        SQLTemp &= "   HICDFUNC.CODIGO ,  "
        SQLTemp &= "   HICADSRV.CODIGO     "

        Ln = 0
        ' gSubOpenDynaset fills TblSis. If it returns false, no block is added, but the
        ' transaction is still committed after this If.
        If gSubOpenDynaset(vDbSys, SQLTemp, TblSis) Then
            Dim EndOfFile As Boolean
            Dim lEstiloTR As String
            EndOfFile = True

            ' This first read primes the loops. With an empty result EndOfFile starts true,
            ' neither loop runs and Content_scroll gets nothing.
            If TblSis.Read Then
                EndOfFile = False
            Else
                EndOfFile = True
            End If

            ' Outer loop, one pass per professional. It takes salon, name and code from the
            ' current row, which the inner loop has not yet consumed, and starts a new DIV and
            ' table for that professional.
            Do Until EndOfFile
                lSalao = gFunMostra(TblSis, "Salao", "")
                lNome = gFunMostra(TblSis, "Nome", "")
                lCodFunc = gFunMostra(TblSis, "CODFUNC", "")
                lDiv = New System.Web.UI.HtmlControls.HtmlGenericControl("DIV")
                ' Every professional gets a separate DIV with class PageBreak, so each block can
                ' be styled and paged on its own.
                lDiv.Attributes.Add("class", "PageBreak")

                lTable = New Table()
                lTable.CssClass = "tblDetalhe"
                lTable.CellPadding = 0
                lTable.CellSpacing = 0
                lTable.Width = Unit.Percentage(100)
                lTable.BorderWidth = Unit.Pixel(0)
                lTable.HorizontalAlign = HorizontalAlign.Center

                ' A header row for each mode. Its cell count must match the banner's ColumnSpan
                ' below and the cells of every detail and totals row of that mode: 7 for mode 0, 6
                ' for mode 1, 7 for mode 2 and 8 for mode 4.
                If vModo = 0 Then
                    Dim lTHead As TableRow = New TableRow()
                    ' Rows marked TableHeader render inside thead, which browsers can repeat at
                    ' the top of each printed page of a long table.
                    lTHead.TableSection = TableRowSection.TableHeader
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    ' Trim turns the number into text, so Trim(360) & "px" gives the width 360px.
                    lCell.Style.Add("width", Trim(360) & "px")
                    lCell.Text = "Servico"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(60) & "px")
                    lCell.Text = "Qtde"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Comissão Vista"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Comissão Prazo"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Total"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Cartão no mes"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Faturamento"
                    lTHead.Cells.Add(lCell)
                    lTable.Rows.Add(lTHead)
                ElseIf vModo = 1 Then
                    ' Mode 1 headers. Comissão is cash plus later card and cheque commission, Taxa
                    ' is card plus debit fees, and Total is their difference.
                    Dim lTHead As TableRow = New TableRow()
                    lTHead.TableSection = TableRowSection.TableHeader
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(360) & "px")
                    lCell.Text = "Servico"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(60) & "px")
                    lCell.Text = "Qtde"
                    lTHead.Cells.Add(lCell)

                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Comissão"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Taxa"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Total"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Faturamento"
                    lTHead.Cells.Add(lCell)
                    lTable.Rows.Add(lTHead)
                ElseIf vModo = 2 Then
                    ' Mode 2 headers, in the order ValorTotal, ValorTotalCom, VlrCartaoCom,
                    ' TxaCartao and TxaDebito as the detail cells fill them.
                    Dim lTHead As TableRow = New TableRow()
                    lTHead.TableSection = TableRowSection.TableHeader
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(360) & "px")
                    lCell.Text = "Servico"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(60) & "px")
                    lCell.Text = "Qtde"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Vlr Total"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Comissão(Total)"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Comissão(Cred)"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Taxa(Cre)"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Taxa(Deb)"
                    lTHead.Cells.Add(lCell)
                    lTable.Rows.Add(lTHead)
                ElseIf vModo = 4 Then
                    ' Mode 4 headers. Total is the sum of the three commission columns,
                    ' Faturamento is ValorTotal and Desc.Salao is VlrDesEstac.
                    Dim lTHead As TableRow = New TableRow()
                    lTHead.TableSection = TableRowSection.TableHeader
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(360) & "px")
                    lCell.Text = "Servico"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(60) & "px")
                    lCell.Text = "Qtde"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Comissão Vista"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Comissão Credito"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Comissão Debito"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Total"
                    lTHead.Cells.Add(lCell)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Faturamento"
                    lTHead.Cells.Add(lCell)
                    lTable.Rows.Add(lTHead)
                    lCell = New TableCell()
                    lCell.Attributes.Add("class", "tblDetCab tbCenter")
                    lCell.Style.Add("width", Trim(96) & "px")
                    lCell.Text = "Desc.Salao"
                    lTHead.Cells.Add(lCell)
                    lTable.Rows.Add(lTHead)

                End If

                ' The name banner spans the whole table width, so its ColumnSpan follows the
                ' header cell count of the mode.
                lRow = New TableRow()
                lRow.Attributes.Add("class", "tdHeadProf")
                lCell = New TableCell
                lCell.Text = "Profissional : " & lNome
                If vModo = 0 Then
                    lCell.ColumnSpan = 7
                ElseIf vModo = 1 Then
                    lCell.ColumnSpan = 6
                ElseIf vModo = 2 Then
                    lCell.ColumnSpan = 7
                ElseIf vModo = 4 Then
                    lCell.ColumnSpan = 8
                End If
                lCell.Style.Add("text-align", "left")
                lRow.Cells.Add(lCell)
                lTable.Rows.Add(lRow)

                ' The accumulators and Ln restart for every professional, so totals cover one
                ' professional and row striping starts again at tipo 1 in each table.
                VlrTotalCom = 0
                VlrVistaCom = 0
                VlrPrazoCom = 0
                VlrTotal = 0
                VlrTot = 0
                VlCrecCom = 0
                VlDebCom = 0
                VlCheqCom = 0
                VlrPrazoComPos = 0
                VlrDesEstac = 0
                VlCaixaCom = 0
                Ln = 0
                ' Inner loop, which consumes rows while salon and code match the values taken at
                ' the top of the outer loop. On a change it exits without reading, so the next
                ' professional's first row is still current when the outer loop repeats. Only
                ' salon and CODFUNC are compared, not the name.
                Do Until EndOfFile
                    If lSalao <> gFunMostra(TblSis, "SALAO", "") Or lCodFunc <> gFunMostra(TblSis, "CODFUNC", "") Then
                        Exit Do
                    End If
                    If vModo = 0 Then
                        ' In mode 0 the totals are added before the zero filter, so a row that is
                        ' not drawn still adds its ValorTotal to VlrTotal. In such a row the three
                        ' commission values are zero, so only Faturamento can differ from the sum
                        ' of the drawn rows.
                        VlrVistaCom = VlrVistaCom + gFunMostra(TblSis, "VlrVistaCom", 0)
                        VlrPrazoCom = VlrPrazoCom + gFunMostra(TblSis, "VlrPrazoCom", 0)
                        VlrPrazoComPos = VlrPrazoComPos + gFunMostra(TblSis, "VlrPrazoComPos", 0)
                        VlrTotal = VlrTotal + gFunMostra(TblSis, "ValorTotal", 0)
                        ' A row is drawn only when at least one of these five values is non-zero.
                        ' A row where all five are zero is left out of the table.
                        If gFunMostra(TblSis, "VlrVistaCom", 0) <> 0 Or
                                gFunMostra(TblSis, "VlrPrazoCom", 0) <> 0 Or
                                gFunMostra(TblSis, "VlrPrazoComPos", 0) <> 0 Or
                                gFunMostra(TblSis, "Qtde", 0) <> 0 Or
                                gFunMostra(TblSis, "ValorTotalCom", 0) <> 0 Then
                            lRow = New TableRow()
                            lRow.Attributes.Add("class", "tdDetTd")
                            ' An even Ln gives tipo 1 and an odd one gives tipo 2. For Ln 0, 0/2
                            ' equals Int(0), so tipo 1; for Ln 1, 0.5 differs from 0, so tipo 2.
                            ' Ln rises only for drawn rows, so skipped rows do not break the
                            ' alternation.
                            If Ln / 2 = Int(Ln / 2) Then
                                lRow.Attributes.Add("tipo", "1")
                            Else
                                lRow.Attributes.Add("tipo", "2")
                            End If
                            Ln += 1
                            lCell = New TableCell
                            ' The service cell shows the code and the description joined by a
                            ' hyphen.
                            lCell.Text = gFunMostra(TblSis, "Serv", "") + "-" + gFunMostra(TblSis, "ESPECIFICA", "")
                            lCell.Style.Add("text-align", "left")
                            lRow.Cells.Add(lCell)
                            lCell = New TableCell
                            ' Str puts a leading space before a non-negative number, so a quantity
                            ' of 3 shows as " 3". The centre alignment keeps it in the middle of
                            ' the cell.
                            lCell.Text = Str(gFunMostra(TblSis, "Qtde", 0))
                            lCell.Style.Add("text-align", "center")
                            lRow.Cells.Add(lCell)
                            lCell = New TableCell
                            ' Format gives two decimals and digit grouping, for example 1234.5 as
                            ' 1,234.50, with the separators of the current culture.
                            lCell.Text = Format(gFunMostra(TblSis, "VlrVistaCom", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)
                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "VlrPrazoCom", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)
                            lCell = New TableCell
                            ' The Total column is cash plus deferred commission. For example, 60
                            ' and 40 give 100, the same sum the totals row makes from its
                            ' accumulators.
                            lCell.Text = Format(gFunMostra(TblSis, "VlrVistaCom", 0) + gFunMostra(TblSis, "VlrPrazoCom", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)
                            lCell = New TableCell
                            ' Cartão no mes shows VlrPrazoComPos, the card plus cheque commission
                            ' on this period's sales.
                            lCell.Text = Format(gFunMostra(TblSis, "VlrPrazoComPos", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)
                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "ValorTotal", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)
                            lTable.Rows.Add(lRow)

                        End If
                    ElseIf vModo = 1 Then
                        ' In mode 1, VlrVistaCom collects commission (cash plus later card and
                        ' cheque) and VlrPrazoCom collects fees (debit plus card), not deferred
                        ' commission. As in mode 0, these are added before the zero filter.
                        VlrVistaCom = VlrVistaCom + gFunMostra(TblSis, "VlrVistaCom", 0) + gFunMostra(TblSis, "VlrPrazoComPos", 0)
                        VlrPrazoCom = VlrPrazoCom + gFunMostra(TblSis, "TxaDebito", 0) + gFunMostra(TblSis, "TxaCartao", 0)
                        VlrTotal = VlrTotal + gFunMostra(TblSis, "ValorTotal", 0)
                        If gFunMostra(TblSis, "VlrVistaCom", 0) <> 0 Or
                                gFunMostra(TblSis, "VlrPrazoCom", 0) <> 0 Or
                                gFunMostra(TblSis, "VlrPrazoComPos", 0) <> 0 Or
                                gFunMostra(TblSis, "Qtde", 0) <> 0 Or
                                gFunMostra(TblSis, "ValorTotalCom", 0) <> 0 Then
                            lRow = New TableRow()
                            lRow.Attributes.Add("class", "tdDetTd")
                            If Ln / 2 = Int(Ln / 2) Then
                                lRow.Attributes.Add("tipo", "1")
                            Else
                                lRow.Attributes.Add("tipo", "2")
                            End If
                            Ln += 1
                            lCell = New TableCell
                            lCell.Text = gFunMostra(TblSis, "Serv", "") + "-" + gFunMostra(TblSis, "ESPECIFICA", "")
                            lCell.Style.Add("text-align", "left")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Str(gFunMostra(TblSis, "Qtde", 0))
                            lCell.Style.Add("text-align", "center")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "VlrVistaCom", 0) + gFunMostra(TblSis, "VlrPrazoComPos", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "TxaDebito", 0) + gFunMostra(TblSis, "TxaCartao", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            ' Net commission per row. Cash 100 plus later 50, less debit fee 3 and
                            ' card fee 5, gives 142.
                            lCell.Text = Format((gFunMostra(TblSis, "VlrVistaCom", 0) + gFunMostra(TblSis, "VlrPrazoComPos", 0) - (gFunMostra(TblSis, "TxaDebito", 0) + gFunMostra(TblSis, "TxaCartao", 0))), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "ValorTotal", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lTable.Rows.Add(lRow)

                        End If
                    ElseIf vModo = 2 Then
                        ' Mode 2 reuses the accumulators under other meanings: VlrPrazoCom holds
                        ' card commission, VlrPrazoComPos the card fee and VlrDesEstac the debit
                        ' fee. There is no zero filter, so every row is drawn and counted.
                        VlrTotal = VlrTotal + gFunMostra(TblSis, "ValorTotal", 0)
                        VlrTotalCom = VlrTotalCom + gFunMostra(TblSis, "ValorTotalCom", 0)
                        VlrPrazoCom = VlrPrazoCom + gFunMostra(TblSis, "VlrCartaoCom", 0)

                        VlrPrazoComPos = VlrPrazoComPos + gFunMostra(TblSis, "TxaCartao", 0)
                        VlrDesEstac = VlrDesEstac + gFunMostra(TblSis, "TxaDebito", 0)
                        lRow = New TableRow()
                        lRow.Attributes.Add("class", "tdDetTd")
                        If Ln / 2 = Int(Ln / 2) Then
                            lRow.Attributes.Add("tipo", "1")
                        Else
                            lRow.Attributes.Add("tipo", "2")
                        End If
                        Ln += 1
                        lCell = New TableCell
                        lCell.Text = gFunMostra(TblSis, "Serv", "") + "-" + gFunMostra(TblSis, "ESPECIFICA", "")
                        lCell.Style.Add("text-align", "left")
                        lRow.Cells.Add(lCell)
                        lCell = New TableCell
                        lCell.Text = Str(gFunMostra(TblSis, "Qtde", 0))
                        lCell.Style.Add("text-align", "center")
                        lRow.Cells.Add(lCell)
                        lCell = New TableCell
                        lCell.Text = Format(gFunMostra(TblSis, "ValorTotal", 0), "#,##0.00")
                        lCell.Style.Add("text-align", "right")
                        lRow.Cells.Add(lCell)
                        lCell = New TableCell
                        lCell.Text = Format(gFunMostra(TblSis, "ValorTotalCom", 0), "#,##0.00")
                        lCell.Style.Add("text-align", "right")
                        lRow.Cells.Add(lCell)
                        lCell = New TableCell
                        lCell.Text = Format(gFunMostra(TblSis, "VlrCartaoCom", 0), "#,##0.00")
                        lCell.Style.Add("text-align", "right")
                        lRow.Cells.Add(lCell)

                        lCell = New TableCell
                        lCell.Text = Format(gFunMostra(TblSis, "TxaCartao", 0), "#,##0.00")
                        lCell.Style.Add("text-align", "right")
                        lRow.Cells.Add(lCell)

                        lCell = New TableCell
                        lCell.Text = Format(gFunMostra(TblSis, "TxaDebito", 0), "#,##0.00")
                        lCell.Style.Add("text-align", "right")
                        lRow.Cells.Add(lCell)

                        lTable.Rows.Add(lRow)
                    ElseIf vModo = 4 Then
                        ' In mode 4, VlrPrazoCom collects credit commission, VlDebCom debit
                        ' commission, VlrTotal the sum of the three commission parts, and VlrTot
                        ' the billed ValorTotal.
                        VlrVistaCom = VlrVistaCom + gFunMostra(TblSis, "VlrVistaCom2", 0)
                        VlrPrazoCom = VlrPrazoCom + gFunMostra(TblSis, "VlrCreCom", 0)
                        VlDebCom = VlDebCom + gFunMostra(TblSis, "VlrDebCom", 0)
                        VlrDesEstac = VlrDesEstac + gFunMostra(TblSis, "VlrDesEstac", 0)
                        VlrTotal = VlrTotal + gFunMostra(TblSis, "VlrVistaCom2", 0) + gFunMostra(TblSis, "VlrCreCom", 0) + gFunMostra(TblSis, "VlrDebCom", 0)
                        VlrTot = VlrTot + gFunMostra(TblSis, "ValorTotal", 0)

                        ' The filter tests VlrVistaCom2 and not VlrVistaCom, because the mode 4
                        ' SELECT does not return VlrVistaCom.
                        If gFunMostra(TblSis, "VlrVistaCom2", 0) <> 0 Or
                                gFunMostra(TblSis, "VlrPrazoCom", 0) <> 0 Or
                                gFunMostra(TblSis, "VlrPrazoComPos", 0) <> 0 Or
                                gFunMostra(TblSis, "Qtde", 0) <> 0 Or
                                gFunMostra(TblSis, "ValorTotalCom", 0) <> 0 Then
                            lRow = New TableRow()
                            lRow.Attributes.Add("class", "tdDetTd")
                            If Ln / 2 = Int(Ln / 2) Then
                                lRow.Attributes.Add("tipo", "1")
                            Else
                                lRow.Attributes.Add("tipo", "2")
                            End If
                            Ln += 1
                            lCell = New TableCell
                            lCell.Text = gFunMostra(TblSis, "Serv", "") + "-" + gFunMostra(TblSis, "ESPECIFICA", "")
                            lCell.Style.Add("text-align", "left")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Str(gFunMostra(TblSis, "Qtde", 0))
                            lCell.Style.Add("text-align", "center")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "VlrVistaCom2", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "VlrCreCom", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "VlrDebCom", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            ' When the credit and debit values of the joined rows are not NULL,
                            ' this sum gives back SUM(VlrTot). For example, 100 + 60 + 40 gives
                            ' 200.
                            lCell.Text = Format((gFunMostra(TblSis, "VlrVistaCom2", 0) + gFunMostra(TblSis, "VlrCreCom", 0) + gFunMostra(TblSis, "VlrDebCom", 0)), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "ValorTotal", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lCell = New TableCell
                            lCell.Text = Format(gFunMostra(TblSis, "VlrDesEstac", 0), "#,##0.00")
                            lCell.Style.Add("text-align", "right")
                            lRow.Cells.Add(lCell)

                            lTable.Rows.Add(lRow)

                        End If
                    End If
                    ' The advancing read sits at the bottom of the inner loop. When it returns
                    ' false, EndOfFile ends the inner loop and then the outer one, after the last
                    ' professional's totals are written.
                    If TblSis.Read Then
                        EndOfFile = False
                    Else
                        EndOfFile = True
                    End If

                Loop
                ' Mode 0 totals: cash, deferred, their sum, card in the period and billing. For
                ' example, cash 60 and deferred 40 give a Total of 100.
                If vModo = 0 Then
                    lRow = New TableRow()
                    lRow.Attributes.Add("class", "tdTotProf")
                    lCell = New TableCell
                    lCell.Text = "Total"
                    lCell.Style.Add("text-align", "left")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = ""
                    lCell.Style.Add("text-align", "center")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrVistaCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrPrazoCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrPrazoCom + VlrVistaCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrPrazoComPos, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrTotal, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lTable.Rows.Add(lRow)
                ElseIf vModo = 1 Then
                    lRow = New TableRow()
                    lRow.Attributes.Add("class", "tdTotProf")
                    lCell = New TableCell
                    lCell.Text = "Total"
                    lCell.Style.Add("text-align", "left")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = ""
                    lCell.Style.Add("text-align", "center")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrVistaCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrPrazoCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    ' Mode 1 net total is commission minus fees from the accumulators. Commission
                    ' 150 and fees 8 give 142.
                    lCell.Text = Format(VlrVistaCom - VlrPrazoCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrTotal, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lTable.Rows.Add(lRow)
                ElseIf vModo = 2 Then
                    lRow = New TableRow()
                    lRow.Attributes.Add("class", "tdTotProf")
                    lCell = New TableCell
                    lCell.Text = "Total"
                    lCell.Style.Add("text-align", "left")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = ""
                    lCell.Style.Add("text-align", "center")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    ' In mode 2, VlrPrazoComPos and VlrDesEstac here hold the card and debit fee
                    ' totals collected in the detail loop, not deferred commission or salon
                    ' discount.
                    lCell.Text = Format(VlrTotal, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrTotalCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrPrazoCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrPrazoComPos, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrDesEstac, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lTable.Rows.Add(lRow)
                ElseIf vModo = 4 Then
                    lRow = New TableRow()
                    lRow.Attributes.Add("class", "tdTotProf")
                    lCell = New TableCell
                    lCell.Text = "Total"
                    lCell.Style.Add("text-align", "left")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = ""
                    lCell.Style.Add("text-align", "center")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    lCell.Text = Format(VlrVistaCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    lCell.Text = Format(VlrPrazoCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    lCell.Text = Format(VlDebCom, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    ' VlrTotal is the three-part commission total, and VlrTot is the billed amount
                    ' shown under Faturamento.
                    lCell.Text = Format(VlrTotal, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Format(VlrTot, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    lCell.Text = Format(VlrDesEstac, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)

                    lTable.Rows.Add(lRow)
                End If
                ' The DIV is added after its totals row, so blocks appear in Content_scroll in
                ' query order, one per professional.
                lDiv.Controls.Add(lTable)
                Me.Content_scroll.Controls.Add(lDiv)

            Loop
            ' The reader is closed before COMMIT because an ADO.NET connection cannot run another
            ' command while a data reader is open on it, unless multiple active result sets are
            ' enabled.
            TblSis.Close()
        End If
        ' The commit ends the transaction opened before CriaComissao. It runs whether or not
        ' gSubOpenDynaset succeeded.
        gSubExecutaSQL(vDbSys, "COMMIT TRANSACTION")
    End Sub
    ''' <summary>
    ''' Builds a four-column report: service, quantity, an optional billing column and commission.
    ''' It runs CriaComissao the same way as gSubImprimeComiss, reads only ##ApuraTotalServ and
    ''' ##ApuraTotalPrazoServ, and takes received amounts out of both the total and the commission.
    ''' The chkFlaFatura query value decides whether the billing column is filled.
    ''' </summary>
    Public Sub gSubImprimeComissVista(ByVal vDbSys As SqlClient.SqlConnection)
        Dim TblSis As SqlClient.SqlDataReader = Nothing
        Dim lTable As Table
        Dim lCell As TableCell
        Dim lCodFunc, lNome, lNumOS, lSalao, lServ As String
        Dim lDiv As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim lDataDe, lDataAte, lStrTit, lFlaFaturamento As String
        Dim lRow As TableRow
        Dim Ln As Integer
        Dim lComVista, lItem As String
        Dim VlrTotal, VlrTotalCom As Decimal
        VlrTotalCom = 0
        VlrTotal = 0
        ' chkFlaFatura is compared with the text true. Any other value, including a missing one,
        ' leaves the billing column blank.
        lFlaFaturamento = Request.QueryString("chkFlaFatura")
        lDataDe = Request.QueryString("DataDe")
        lDataAte = Request.QueryString("DataAte")
        lCodFunc = Request.QueryString("cboProfiss")
        lStrTit = ""
        lDiv = New System.Web.UI.HtmlControls.HtmlGenericControl("DIV")

        lTable = New Table()
        lRow = New TableRow()
        lCell = New TableCell()

        lStrTit = "Comissão - Profissional: " &
                "Período de " & lDataDe & " até " & lDataAte
        Me.header_print.InnerText = lStrTit

        ' The same dd/mm/yyyy to yyyymmdd reordering as in gSubImprimeComiss; the title above
        ' still shows the dates as entered.
        lDataDe = Mid(lDataDe, 7, 4) & Mid(lDataDe, 4, 2) & Mid(lDataDe, 1, 2)
        lDataAte = Mid(lDataAte, 7, 4) & Mid(lDataAte, 4, 2) & Mid(lDataAte, 1, 2)

        Dim SqlCriaComissao As String
        SqlCriaComissao = ""
        SqlCriaComissao &= "EXEC CriaComissao "
        ' Quotes are doubled the same way, so a'b is sent as a''b inside the literal.
        SqlCriaComissao &= "   @DtaIni  = '" & Replace(lDataDe, "'", "''") & "', "
        SqlCriaComissao &= "   @DtaFim  = '" & Replace(lDataAte, "'", "''") & "', "
        SqlCriaComissao &= "   @Salao   = '" & gSalaoCorr & "' , "
        SqlCriaComissao &= "   @CodFunc = '" & Replace(lCodFunc, "'", "''") & "' "

        ' CriaComissao fills global temporary tables, shared by every connection: it runs in
        ' one transaction with the reading below, so another run waits until this one has read them.
        gSubExecutaSQL(vDbSys, "BEGIN TRANSACTION")
        gSubExecutaSQL(vDbSys, SqlCriaComissao)


        Dim SQLTemp As String
        SQLTemp = ""

        ' ESPECIFICA is wrapped in MAX because it is not in the GROUP BY. Each group has a single
        ' SERV, so MAX returns that service's description.
        SQLTemp &= "SELECT  "
        SQLTemp &= "   ##ApuraTotalServ.CodFunc AS CodFunc,  "
        SQLTemp &= "   ##ApuraTotalServ.Salao   AS Salao, "
        SQLTemp &= "   ##ApuraTotalServ.SERV    AS Serv, "
        SQLTemp &= "   HICDFUNC.NOME   AS  NOME, "
        SQLTemp &= "   MAX(HICADSRV.ESPECIFICA) AS ESPECIFICA,  "
        SQLTemp &= "   SUM(##ApuraTotalServ.QtdServ)   AS Qtde ,  "
        ' Received amounts are taken out of both sums. Commission 300 less received 50 gives
        ' ValorTotalCom 250. When no row of the group matches ##ApuraTotalPrazoServ, the
        ' subtracted SUM is NULL and so is the result.
        SQLTemp &= "   SUM(##ApuraTotalServ.VlrTotCom) - SUM(##ApuraTotalPrazoServ.VlrRecCom) AS ValorTotalCom, "
        SQLTemp &= "   SUM(##ApuraTotalServ.VlrTot)    - SUM(##ApuraTotalPrazoServ.VlrRec)    AS ValorTotal "
        SQLTemp &= "FROM  "
        ' ##ApuraTotalServ is the base table, so only items present there are listed. The other
        ' tables only add names, descriptions and received amounts.
        SQLTemp &= "   ##ApuraTotalServ "
        SQLTemp &= "   LEFT JOIN HIMVCORP "
        SQLTemp &= "     ON HIMVCORP.Salao  = ##ApuraTotalServ.Salao AND  "
        SQLTemp &= "        HIMVCORP.Codigo = ##ApuraTotalServ.Codigo  "
        SQLTemp &= "   LEFT JOIN HICADSRV "
        SQLTemp &= "     ON HICADSRV.CODIGO = ##ApuraTotalServ.SERV "
        SQLTemp &= "   LEFT JOIN HICDFUNC "
        SQLTemp &= "     ON HICDFUNC.Codigo = ##ApuraTotalServ.CodFunc AND "
        SQLTemp &= "        HICDFUNC.Salao  = ##ApuraTotalServ.Salao "
        ' ##ApuraTotalPrazoServ is matched on professional as well as salon, item and service, so
        ' received amounts stay with the professional who did the service.
        SQLTemp &= "   LEFT JOIN ##ApuraTotalPrazoServ "
        SQLTemp &= "     ON ##ApuraTotalPrazoServ.CODFUNC = ##ApuraTotalServ.CODFUNC AND  "
        SQLTemp &= "        ##ApuraTotalPrazoServ.SALAO   = ##ApuraTotalServ.SALAO   AND "
        SQLTemp &= "        ##ApuraTotalPrazoServ.CODIGO  = ##ApuraTotalServ.CODIGO  AND "
        SQLTemp &= "        ##ApuraTotalPrazoServ.SERV    = ##ApuraTotalServ.SERV "
        SQLTemp &= "GROUP BY  "
        SQLTemp &= "   ##ApuraTotalServ.Salao,   "
        SQLTemp &= "   ##ApuraTotalServ.CodFunc, "
        SQLTemp &= "   ##ApuraTotalServ.SERV,   "
        SQLTemp &= "   HICDFUNC.NOME "
        ' Rows are sorted by salon, professional name and then professional code, so each
        ' professional's rows stay together even when two share a name.
        SQLTemp &= "ORDER BY  "
        SQLTemp &= "   ##ApuraTotalServ.Salao, "
        SQLTemp &= "   HICDFUNC.NOME , "
        SQLTemp &= "   ##ApuraTotalServ.CodFunc, "
        SQLTemp &= "   ##ApuraTotalServ.SERV "

        ' Ln is set once here and never reset, so row striping continues from one professional's
        ' table into the next.
        Ln = 0
        ' If gSubOpenDynaset fails, nothing is added, and the COMMIT below still closes the
        ' transaction.
        If gSubOpenDynaset(vDbSys, SQLTemp, TblSis) Then
            Dim EndOfFile As Boolean
            Dim lEstiloTR As String
            EndOfFile = True

            If TblSis.Read Then
                EndOfFile = False
            Else
                EndOfFile = True
            End If

            ' Outer loop, one block per professional. It uses the current row's salon, name and
            ' code as the break values for the inner loop.
            Do Until EndOfFile
                lSalao = gFunMostra(TblSis, "Salao", "")
                lNome = gFunMostra(TblSis, "Nome", "")
                lCodFunc = gFunMostra(TblSis, "CodFunc", "")
                lDiv = New System.Web.UI.HtmlControls.HtmlGenericControl("DIV")
                lDiv.Attributes.Add("class", "PageBreak")

                lTable = New Table()
                lTable.CssClass = "tblDetalhe"
                lTable.CellPadding = 0
                lTable.CellSpacing = 0
                lTable.Width = Unit.Percentage(100)
                lTable.BorderWidth = Unit.Pixel(0)
                lTable.HorizontalAlign = HorizontalAlign.Center

                Dim lTHead As TableRow = New TableRow()
                lTHead.TableSection = TableRowSection.TableHeader
                lCell = New TableCell()
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                lCell.Style.Add("width", Trim(360) & "px")
                lCell.Text = "Servico"
                lTHead.Cells.Add(lCell)
                lCell = New TableCell()
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                lCell.Style.Add("width", Trim(60) & "px")
                lCell.Text = "Qtde"
                lTHead.Cells.Add(lCell)
                lCell = New TableCell()
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                lCell.Style.Add("width", Trim(96) & "px")
                ' With billing off, the header cell holds a space rather than being removed, so
                ' the table keeps four columns to match the banner's ColumnSpan of 4.
                If lFlaFaturamento = "true" Then
                    lCell.Text = "Faturamento"
                Else
                    lCell.Text = " "
                End If
                lTHead.Cells.Add(lCell)
                lCell = New TableCell()
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                lCell.Style.Add("width", Trim(96) & "px")
                lCell.Text = "Comissão"
                lTHead.Cells.Add(lCell)
                lTable.Rows.Add(lTHead)

                lRow = New TableRow()
                lRow.Attributes.Add("class", "tdHeadProf")
                lCell = New TableCell
                lCell.Text = "Profissional : " & lNome
                ' The banner spans the four header columns.
                lCell.ColumnSpan = 4
                lCell.Style.Add("text-align", "left")
                lRow.Cells.Add(lCell)
                lTable.Rows.Add(lRow)

                VlrTotalCom = 0
                VlrTotal = 0
                Do Until EndOfFile
                    ' The break is on salon, name and code, to match the ORDER BY.
                    If lSalao <> gFunMostra(TblSis, "SALAO", "") Or lNome <> gFunMostra(TblSis, "Nome", "") Or lCodFunc <> gFunMostra(TblSis, "CodFunc", "") Then
                        Exit Do
                    End If
                    ' No zero filter here: every row is drawn and added to both totals, including
                    ' the billing total when its column is hidden.
                    VlrTotal = VlrTotal + gFunMostra(TblSis, "ValorTotal", 0)
                    VlrTotalCom = VlrTotalCom + gFunMostra(TblSis, "ValorTotalCom", 0)
                    lRow = New TableRow()
                    lRow.Attributes.Add("class", "tdDetTd")
                    If Ln / 2 = Int(Ln / 2) Then
                        lRow.Attributes.Add("tipo", "1")
                    Else
                        lRow.Attributes.Add("tipo", "2")
                    End If
                    Ln += 1
                    lCell = New TableCell
                    lCell.Text = gFunMostra(TblSis, "Serv", "") + "-" + gFunMostra(TblSis, "ESPECIFICA", "")
                    lCell.Style.Add("text-align", "left")
                    lRow.Cells.Add(lCell)
                    lCell = New TableCell
                    lCell.Text = Str(gFunMostra(TblSis, "Qtde", 0))
                    lCell.Style.Add("text-align", "center")
                    lRow.Cells.Add(lCell)
                    ' An empty cell stands in for billing when it is off, keeping the commission
                    ' value in the fourth column under its header.
                    If lFlaFaturamento = "true" Then
                        lCell = New TableCell
                        lCell.Text = Format(gFunMostra(TblSis, "ValorTotal", 0), "#,##0.00")
                        lCell.Style.Add("text-align", "right")
                        lRow.Cells.Add(lCell)
                    Else
                        lCell = New TableCell
                        lRow.Cells.Add(lCell)
                    End If
                    lCell = New TableCell
                    lCell.Text = Format(gFunMostra(TblSis, "ValorTotalCom", 0), "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                    lTable.Rows.Add(lRow)
                    If TblSis.Read Then
                        EndOfFile = False
                    Else
                        EndOfFile = True
                    End If

                Loop
                lRow = New TableRow()
                lRow.Attributes.Add("class", "tdTotProf")
                lCell = New TableCell
                lCell.Text = "Total"
                lCell.Style.Add("text-align", "left")
                lRow.Cells.Add(lCell)
                lCell = New TableCell
                lCell.Text = ""
                lCell.Style.Add("text-align", "center")
                lRow.Cells.Add(lCell)
                ' The totals row fills the billing column the same way as the detail rows, so its
                ' cells stay lined up with the header.
                If lFlaFaturamento = "true" Then
                    lCell = New TableCell
                    lCell.Text = Format(VlrTotal, "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)
                Else
                    lCell = New TableCell
                    lRow.Cells.Add(lCell)
                End If
                lCell = New TableCell
                lCell.Text = Format(VlrTotalCom, "#,##0.00")
                lCell.Style.Add("text-align", "right")
                lRow.Cells.Add(lCell)
                lTable.Rows.Add(lRow)

                lDiv.Controls.Add(lTable)
                Me.Content_scroll.Controls.Add(lDiv)

            Loop
            ' The reader is closed before COMMIT, because the connection cannot run another
            ' command while it is open.
            TblSis.Close()
        End If
        ' Commits the transaction begun before CriaComissao, which ends its hold on the global
        ' temporary tables.
        gSubExecutaSQL(vDbSys, "COMMIT TRANSACTION")
    End Sub
End Class
