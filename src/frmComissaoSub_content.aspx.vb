' Builds a printable commission report by sub-salon for the period passed in the DataDe and
' DataAte query-string values. Page_Load first checks the session, then builds the report only on
' postbacks through mSubCarregaTela, which opens the database and hands the connection to
' gSubImprimeComiss. That routine runs one aggregated SQL query and walks the reader once,
' starting a new table whenever the sub-salon name changes. Each table gets a header, one line per
' receipt date and close date, and a totals line. The tables are added to Content_scroll in the
' order the query returns them.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

Partial Public Class frmComissaoSub_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Put user code to initialize the page here
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If

        ' The report is built only on postbacks. The first request just renders the page.
        If IsPostBack Then
            mSubCarregaTela()
        End If

        ' Timer1 is on only for the first, non-postback render. A postback from it builds the
        ' report, and the timer is then switched off so it does not fire again.
        Timer1.Enabled = (Not IsPostBack)

    End Sub

#Region "SUB ROTINAS DE CARGA DE DADOS"

    Private Sub mSubCarregaTela()

        ' sistema --------------------------------------------------------------------------------
        Dim lDbSys As New SqlConnection

        ' On a failed open, no report is built and pnlErro shows the text held in gsErro.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), lDbSys) Then

            ' DECLARACAO DE VARIAVEIS ---------------------------------------------------------------------
            Dim lsltemp As String = ""
            Dim lDbRead As SqlDataReader = Nothing

            gSubImprimeComiss(lDbSys)
            ' PnlContent2 is shown only after the report has been built, so it stays hidden when
            ' the database could not be opened.
            Me.PnlContent2.Visible = True

            ' The connection is closed only after gSubImprimeComiss has finished reading from it.
            lDbSys.Close()
        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If

    End Sub

    '   Rotina para imprimir a comissão por sub-salão
    Sub gSubImprimeComiss(ByVal vDbSys As SqlConnection)

        '   DECLARACAO DE VARIAVEIS DE PROGRAMA
        Dim lDataDe = Request.QueryString("DataDe")
        Dim lDataAte = Request.QueryString("DataAte")

        '   DECLARACAO DE VARIAVEIS DE BASE DE DADOS
        Dim lDbRead As SqlDataReader = Nothing

        '   DECLARACAO DE VARIAVEIS DE TELA
        Dim lTotQtdProc As Decimal = 0
        Dim lTotVlrProc As Decimal = 0
        Dim lTotIPIBProc As Decimal = 0
        Dim lTotVPHProc As Decimal = 0

        Dim lsltemp As String = ""
        Dim lDescr As String = ""

        Dim lDivImpBot As HtmlGenericControl = New HtmlGenericControl("DIV")

        Dim lTab As Table = New Table
        Dim lRow As TableRow = New TableRow
        Dim lCell As TableCell = New TableCell

        ' The page title uses the dates exactly as received, so it must be set before the next two
        ' lines overwrite them.
        lDescr = "Comissão Sub-Salão: Período de " & lDataDe & " até " & lDataAte
        header_print.InnerText = lDescr

        ' Rearranges dd/MM/yyyy text into yyyyMMdd by taking the year, month and day substrings.
        ' SQL Server reads this unseparated form as a date no matter what its language setting is.
        lDataDe = Mid(lDataDe, 7, 4) & Mid(lDataDe, 4, 2) & Mid(lDataDe, 1, 2)
        lDataAte = Mid(lDataAte, 7, 4) & Mid(lDataAte, 4, 2) & Mid(lDataAte, 1, 2)

        lsltemp = ""
        lsltemp = lsltemp & "DECLARE "
        lsltemp = lsltemp & "   @DtaIni DATETIME, "
        lsltemp = lsltemp & "   @DtaFim DATETIME, "
        lsltemp = lsltemp & "   @SALAO  char(2), "
        lsltemp = lsltemp & "   @CodFunc char(3) "
        lsltemp = lsltemp & " "
        ' @SALAO '99' and @CodFunc '000' are fixed here. Through the OR clauses in the WHERE, they
        ' let every salon and every employee pass.
        lsltemp = lsltemp & "SELECT @DtaIni = '" & Replace(lDataDe, "'", "''") & "', @DtaFim = '" & Replace(lDataAte, "'", "''") & "', @SALAO = '99', @CodFunc = '000' "
        lsltemp = lsltemp & " "
        lsltemp = lsltemp & "SELECT     "
        lsltemp = lsltemp & "   HICADSUBSALAO.CodSubsalao,    "
        lsltemp = lsltemp & "   HICADSUBSALAO.NomSubSalao,    "
        lsltemp = lsltemp & "   HIMVPAGT.DATAREC,"
        lsltemp = lsltemp & "   HIMVITEM.DATA,"
        ' VlrPago is each item's share of a payment. It is the item total minus a deduction, times
        ' the payment VALOR over the order's VLPAGO, times PerServ (default 1). The deduction is
        ' VlrDesEstac when set, 0 when the total is 0, and otherwise the service's VlrEstac.
        ' Example: total 100, deduction 10, payment 60 of VLPAGO 120 gives 90*60/120 = 45.00. A
        ' zero VLPAGO yields 0 instead of dividing by zero.
        lsltemp = lsltemp & "   SUM(ROUND(             "
        lsltemp = lsltemp & "            CASE                 "
        lsltemp = lsltemp & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0 "
        lsltemp = lsltemp & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) "
        lsltemp = lsltemp & "            END , 2 )) AS VlrPago,     "
        lsltemp = lsltemp & "/*   AREA DE COMISSAO */    "
        ' VlrComSubSalao applies the commission percentage to the same share. HIFUNSER's
        ' per-product rate comes first, then the employee's HICDFUNC rate, else 0. Example: 45.00
        ' at 40 gives 18.00.
        lsltemp = lsltemp & "   SUM(ROUND(             "
        lsltemp = lsltemp & "            CASE                 "
        lsltemp = lsltemp & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0 "
        lsltemp = lsltemp & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) "
        lsltemp = lsltemp & "            END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 , 2 )) AS VlrComSubSalao,     "
        lsltemp = lsltemp & "/*   AREA DE TAXAS */     "
        ' TxaCreBrt applies TabCartao.TaxaAdm to the gross share of CCRE payments only. The page
        ' never reads this column.
        lsltemp = lsltemp & "   SUM((CASE        "
        lsltemp = lsltemp & "      WHEN HIMVPAGT.TIPO = 'CCRE' THEN           "
        lsltemp = lsltemp & "         ROUND(             "
        lsltemp = lsltemp & "            CASE                 "
        lsltemp = lsltemp & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 "
        lsltemp = lsltemp & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1)  "
        lsltemp = lsltemp & "            END , 2 )        "
        lsltemp = lsltemp & "      ELSE 0    "
        lsltemp = lsltemp & "      END )* TabCartao.TaxaAdm / 100 "
        lsltemp = lsltemp & "   ) AS TxaCreBrt,   "
        ' TxaCre applies the card's TaxaAdm to the commission, not the gross share, for CCRE
        ' payments. Example: commission 18.00 with TaxaAdm 3 gives 0.54. Where TaxaAdm is NULL the
        ' row's term is NULL, and SUM skips it.
        lsltemp = lsltemp & "   SUM((CASE        "
        lsltemp = lsltemp & "      WHEN HIMVPAGT.TIPO = 'CCRE' THEN           "
        lsltemp = lsltemp & "         ROUND(             "
        lsltemp = lsltemp & "            CASE                 "
        lsltemp = lsltemp & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 "
        lsltemp = lsltemp & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1)  "
        lsltemp = lsltemp & "            END , 2 )        "
        lsltemp = lsltemp & "      ELSE 0    "
        lsltemp = lsltemp & "      END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 )* TabCartao.TaxaAdm / 100 "
        lsltemp = lsltemp & "   ) AS TxaCre,   "
        ' TxaDeb does the same for CDEB payments, but takes TaxaAdm from TabCartEle instead of
        ' TabCartao.
        lsltemp = lsltemp & "   SUM((CASE        "
        lsltemp = lsltemp & "      WHEN HIMVPAGT.TIPO = 'CDEB' THEN           "
        lsltemp = lsltemp & "         ROUND(             "
        lsltemp = lsltemp & "            CASE                 "
        lsltemp = lsltemp & "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0                 "
        lsltemp = lsltemp & "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0) * COALESCE(HIMVCOMISS.PerServ, 1) "
        lsltemp = lsltemp & "            END , 2 )        "
        lsltemp = lsltemp & "      ELSE 0    "
        lsltemp = lsltemp & "    END * COALESCE(HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 ) * TabCartEle.TaxaAdm / 100 "
        lsltemp = lsltemp & "    ) AS TxaDeb   "
        lsltemp = lsltemp & "FROM     "
        lsltemp = lsltemp & "   HIMVITEM    "
        lsltemp = lsltemp & "   LEFT JOIN HIMVITEMPRE "
        lsltemp = lsltemp & "      ON HIMVITEMPRE.SALAO  = HIMVITEM.SALAO AND "
        lsltemp = lsltemp & "         HIMVITEMPRE.CODBAI = HIMVITEM.CODIGO AND "
        lsltemp = lsltemp & "         HIMVITEMPRE.SERV   = HIMVITEM.SERV "
        lsltemp = lsltemp & "   LEFT JOIN HIMVCORP       "
        lsltemp = lsltemp & "      ON HIMVCORP.SALAO  = HIMVITEM.SALAO AND           "
        lsltemp = lsltemp & "         HIMVCORP.CODIGO = HIMVITEM.CODIGO "
        lsltemp = lsltemp & "   LEFT JOIN HIMVPAGT       "
        lsltemp = lsltemp & "      ON HIMVITEM.SALAO  = HIMVPAGT.SALAO AND           "
        lsltemp = lsltemp & "         HIMVITEM.CODIGO = HIMVPAGT.CODIGO  "
        ' The employee credited is HIMVCOMISS.CODFUNC when a commission row exists, else the
        ' item's CODFUNC. The same expression drives the HICDFUNC and HIFUNSER joins and the
        ' filters below.
        lsltemp = lsltemp & "   LEFT JOIN HIMVCOMISS         "
        lsltemp = lsltemp & "      ON HIMVCOMISS.SALAO  = HIMVITEM.SALAO  AND      "
        lsltemp = lsltemp & "         HIMVCOMISS.CODIGO = HIMVITEM.CODIGO AND           "
        lsltemp = lsltemp & "         HIMVCOMISS.SERV   = HIMVITEM.SERV  "
        lsltemp = lsltemp & "   LEFT JOIN HICDFUNC       "
        lsltemp = lsltemp & "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND           "
        lsltemp = lsltemp & "         HICDFUNC.CODIGO = COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC)  "
        lsltemp = lsltemp & "   LEFT JOIN HIFUNSER       "
        lsltemp = lsltemp & "      ON HIFUNSER.SALAO = HIMVITEM.SALAO AND           "
        lsltemp = lsltemp & "         HIFUNSER.CODIGO = COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) AND            "
        ' HIFUNSER is matched on the first two characters of the service code, which serve as its
        ' CodPrd.
        lsltemp = lsltemp & "         HIFUNSER.CodPrd = substring(HIMVITEM.SERV,1,2)    "
        lsltemp = lsltemp & "   LEFT JOIN HICADSUBSALAO"
        ' The sub-salon comes from the credited employee's SeqSubSal. Items whose employee has no
        ' sub-salon get NULL code and name and group together.
        lsltemp = lsltemp & "      ON HICADSUBSALAO.SeqReg = HICDFUNC.SeqSubSal"
        lsltemp = lsltemp & "   LEFT JOIN TabCartao       "
        lsltemp = lsltemp & "      ON TabCartao.CodCart = HIMVPAGT.CodCart     "
        lsltemp = lsltemp & "   LEFT JOIN TabCartEle       "
        lsltemp = lsltemp & "      ON TabCartEle.CodCart = HIMVPAGT.CodCart     "
        lsltemp = lsltemp & "   LEFT JOIN HICADSRV       "
        lsltemp = lsltemp & "      ON HICADSRV.CODIGO = HIMVITEM.SERV  "
        lsltemp = lsltemp & "WHERE    "
        ' Items credited to employee '000' are left out, as are payments of type PEND.
        lsltemp = lsltemp & "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) <> '000' AND "
        lsltemp = lsltemp & "   HIMVPAGT.TIPO <> 'PEND' AND          "
        lsltemp = lsltemp & ""
        lsltemp = lsltemp & "   (       "
        lsltemp = lsltemp & "      HIMVITEM.SALAO = @SALAO OR        "
        lsltemp = lsltemp & "      @SALAO = '99'     "
        lsltemp = lsltemp & "   ) AND      "
        lsltemp = lsltemp & "   (       "
        lsltemp = lsltemp & "      COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) = @CodFunc OR        "
        lsltemp = lsltemp & "      @CodFunc = '000'     "
        lsltemp = lsltemp & "   ) AND     "
        lsltemp = lsltemp & "   (          "
        ' Rows are chosen by payment receipt date, not by item date, within the inclusive range.
        lsltemp = lsltemp & "    HIMVPAGT.DATAREC >= @DtaIni AND           "
        lsltemp = lsltemp & "    HIMVPAGT.DATAREC <= @DtaFim        "
        lsltemp = lsltemp & "   ) "
        ' Each output row is one sub-salon on one receipt date and item date pair. The ORDER BY
        ' keeps a sub-salon's rows adjacent, which the grouping loop below depends on.
        lsltemp = lsltemp & "GROUP BY "
        lsltemp = lsltemp & "   HICADSUBSALAO.CodSubsalao,    "
        lsltemp = lsltemp & "   HICADSUBSALAO.NomSubSalao,    "
        lsltemp = lsltemp & "   HIMVITEM.DATA,"
        lsltemp = lsltemp & "   HIMVPAGT.DATAREC "
        lsltemp = lsltemp & "ORDER BY "
        lsltemp = lsltemp & "   HICADSUBSALAO.CodSubsalao,    "
        lsltemp = lsltemp & "   HICADSUBSALAO.NomSubSalao,    "
        lsltemp = lsltemp & "   HIMVPAGT.DATAREC,"
        lsltemp = lsltemp & "   HIMVITEM.DATA"


        Dim lCont As Integer = 0

        ' Nothing is added to the page if the query cannot be opened. lDbRead is closed only
        ' inside this branch.
        If gSubOpenDynaset(vDbSys, lsltemp, lDbRead) Then

            Dim lEOF As Boolean = True

            ' Reads the first row ahead. An empty result leaves lEOF True, so no table is built.
            If lDbRead.Read() Then

                lEOF = False
            Else
                lEOF = True

            End If

            ' Each outer pass builds one table for the sub-salon named on the current row. The
            ' inner loop consumes that sub-salon's rows and leaves the reader on the first row of
            ' the next.
            Do While (Not lEOF)

                lDescr = gFunMostra(lDbRead, "NomSubSalao", "")

                ' Each sub-salon gets its own div with class PageBreak, so the tables print on
                ' separate pages.
                lDivImpBot = New HtmlGenericControl("DIV")
                lDivImpBot.Attributes.Add("class", "PageBreak")

                lTab = New Table
                lTab.CssClass = "tblDetalhe"
                lTab.CellPadding = 0
                lTab.CellSpacing = 0
                lTab.Width = Unit.Percentage(100)
                lTab.BorderWidth = Unit.Pixel(0)
                lTab.HorizontalAlign = HorizontalAlign.Center

                lRow = New TableRow
                lRow.TableSection = TableRowSection.TableHeader
                lCell = New TableCell
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                ' Trim(96) turns the number into the text "96", giving a width of "96px".
                lCell.Style.Add("width", Trim(96) & "px")
                lCell.Text = "Data Rec"
                lRow.Cells.Add(lCell)

                lCell = New TableCell
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                lCell.Style.Add("width", Trim(96) & "px")
                lCell.Text = "Data Fec"
                lRow.Cells.Add(lCell)

                lCell = New TableCell
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                lCell.Style.Add("width", Trim(96) & "px")
                lCell.Text = "Recebido"
                lRow.Cells.Add(lCell)

                lCell = New TableCell
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                lCell.Style.Add("width", Trim(96) & "px")
                lCell.Text = "Comissão"
                lRow.Cells.Add(lCell)

                lCell = New TableCell
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                lCell.Style.Add("width", Trim(96) & "px")
                lCell.Text = "Taxas"
                lRow.Cells.Add(lCell)

                lCell = New TableCell
                lCell.Attributes.Add("class", "tblDetCab tbCenter")
                lCell.Style.Add("width", Trim(96) & "px")
                lCell.Text = "Total"
                lRow.Cells.Add(lCell)

                lTab.Rows.Add(lRow)

                ' This title line spans all six columns and shows the sub-salon name above its
                ' detail lines.
                lRow = New TableRow
                lRow.Attributes.Add("class", "tdHeadProf")

                lCell = New TableCell
                lCell.Text = "Sub-Salão: " & lDescr
                lCell.ColumnSpan = 6
                lCell.Style.Add("text-align", "left")
                lRow.Cells.Add(lCell)

                lTab.Rows.Add(lRow)

                ' The four totals and the stripe counter restart for each sub-salon.
                lTotQtdProc = 0
                lTotVlrProc = 0
                lTotIPIBProc = 0
                lTotVPHProc = 0
                lCont = 0

                Do While (Not lEOF)

                    ' A change of sub-salon name ends this table. The first row always matches,
                    ' because lDescr was just read from it, so each outer pass consumes at least
                    ' one row.
                    If lDescr <> gFunMostra(lDbRead, "NomSubSalao", "") Then
                        Exit Do
                    End If

                    ' lTotQtdProc sums the Recebido column, lTotVlrProc the commission,
                    ' lTotIPIBProc the taxes, and lTotVPHProc the commission net of taxes.
                    lTotQtdProc += gFunMostra(lDbRead, "VlrPago", 0)
                    lTotVlrProc += gFunMostra(lDbRead, "VlrComSubSalao", 0)
                    lTotIPIBProc = lTotIPIBProc + gFunMostra(lDbRead, "TxaCre", 0) + gFunMostra(lDbRead, "TxaDeb", 0)
                    lTotVPHProc = lTotVPHProc + gFunMostra(lDbRead, "VlrComSubSalao", 0) - gFunMostra(lDbRead, "TxaCre", 0) - gFunMostra(lDbRead, "TxaDeb", 0)

                    lRow = New TableRow
                    lRow.Attributes.Add("class", "tdDetTd")
                    ' The tipo attribute alternates 1, 2, 1, … and restarts at 1 for each table's
                    ' first detail line.
                    If lCont Mod 2 = 0 Then
                        lRow.Attributes.Add("tipo", "1")
                    Else
                        lRow.Attributes.Add("tipo", "2")
                    End If

                    lCont += 1

                    lCell = New TableCell
                    ' gFunMostra is called with the column name and a fallback of 0. The result is
                    ' shown as day/month/year.
                    lCell.Text = Format(gFunMostra(lDbRead, "DataRec", 0), "dd/MM/yyyy")
                    lCell.Style.Add("text-align", "center")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    lCell.Text = Format(gFunMostra(lDbRead, "Data", 0), "dd/MM/yyyy")
                    lCell.Style.Add("text-align", "center")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    lCell.Text = Format(gFunMostra(lDbRead, "VlrPago", 0), "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    lCell.Text = Format(gFunMostra(lDbRead, "VlrComSubSalao", 0), "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    ' The Taxas column is credit tax plus debit tax.
                    lCell.Text = Format(gFunMostra(lDbRead, "TxaCre", 0) + gFunMostra(lDbRead, "TxaDeb", 0), "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)

                    lCell = New TableCell
                    ' The Total column is commission minus both taxes. Example: 18.00 - 0.54 - 0 =
                    ' 17.46.
                    lCell.Text = Format(gFunMostra(lDbRead, "VlrComSubSalao", 0) - gFunMostra(lDbRead, "TxaCre", 0) - gFunMostra(lDbRead, "TxaDeb", 0), "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    lRow.Cells.Add(lCell)

                    lTab.Rows.Add(lRow)

                    ' Advances the reader. The end of the data ends both loops, because they share
                    ' lEOF.
                    If lDbRead.Read() Then
                        lEOF = False
                    Else
                        lEOF = True
                    End If

                Loop

                ' The totals line leaves the Data Fec column blank and shows the four totals
                ' accumulated for this sub-salon.
                lRow = New TableRow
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
                lCell.Text = Format(lTotQtdProc, "#,##0.00")
                lCell.Style.Add("text-align", "right")
                lRow.Cells.Add(lCell)

                lCell = New TableCell
                lCell.Text = Format(lTotVlrProc, "#,##0.00")
                lCell.Style.Add("text-align", "right")
                lRow.Cells.Add(lCell)

                lCell = New TableCell
                lCell.Text = Format(lTotIPIBProc, "#,##0.00")
                lCell.Style.Add("text-align", "right")
                lRow.Cells.Add(lCell)

                lCell = New TableCell
                lCell.Text = Format(lTotVPHProc, "#,##0.00")
                lCell.Style.Add("text-align", "right")
                lRow.Cells.Add(lCell)

                lTab.Rows.Add(lRow)

                lDivImpBot.Controls.Add(lTab)
                ' Tables are added to Content_scroll in the order the reader returned the
                ' sub-salons.
                Content_scroll.Controls.Add(lDivImpBot)

            Loop

            ' The reader is closed once every row has been consumed by the loops.
            lDbRead.Close()

        End If

    End Sub

#End Region

End Class
