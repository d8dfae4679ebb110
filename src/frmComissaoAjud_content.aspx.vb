Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class frmComissaoAjud_content
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Every request first checks that the session holds a user ID. If it does not, an error
    ''' message and a return URL are stored in the session, and the body's onload script sends the
    ''' parent frame to the error page, so no report is built.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
        Else
            ' The first request only renders the empty page shell. The report tables are built on
            ' a postback, when mSubCarregaTela runs and reads its filters from
            ' Request.QueryString.
            If IsPostBack Then
                Call mSubCarregaTela()
            End If
            ' Timer1 is enabled only on the first, non-postback request and is disabled on every
            ' postback, so it is off by the time the report has been built.
            Timer1.Enabled = Not IsPostBack
        End If
    End Sub

    ''' <summary>
    ''' Opens a connection with the credentials kept in the session, picks a report layout from
    ''' stored parameters, and passes the open connection to gSubImprimeComiss. That call adds the
    ''' tables to Content_scroll and commits its own transaction before the connection is closed
    ''' here.
    ''' </summary>
    Private Sub mSubCarregaTela()
        Dim db            As New SqlConnection
        Dim dbr           As SqlDataReader
        Dim lngFlaVista   As Integer
        Dim lngFlaComiss  As Integer
        Dim dbFlaZen      As Integer
        Dim vDadProm      As String

        ' gSubAbreDatabase fills db and returns True on success. On failure nothing is queried,
        ' and the error panel shows the text left in gsErro.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            dbr = Nothing

            ' Each parameter is read as text with "0" as the fallback, then converted by Val. Val
            ' yields 0 for text that does not begin with a number, so a missing or odd parameter
            ' behaves like 0.
            lngFlaVista = Val(modDB.gFunPegaParametroSQL(db, "gnParComVista", "0"))
            lngFlaComiss = Val(modDB.gFunPegaParametroSQL(db, "gnParRelComissao", "0"))
            vDadProm = ""
            dbFlaZen = Val(modDB.gFunPegaParametroSQL(db, "gnFlaZen", "0"))

            ' Mode choice when gnParRelComissao is 0: gnFlaZen = 1 selects mode 4, and any other
            ' gnFlaZen selects mode 1. For example, gnParRelComissao 0 with gnFlaZen 0 gives mode
            ' 1.
            If lngFlaComiss = 0 Then
                If dbFlaZen = 1 Then
                  Call gSubImprimeComiss(db, 4)
                Else
                  Call gSubImprimeComiss(db, 1)
                End If
            Else
                ' A nonzero gnParRelComissao is used directly as the mode; for example, 2 selects
                ' the layout that nets out received amounts. A value other than 1, 2 or 4 takes
                ' the default SQL columns but matches no header, row or total branch, so each
                ' table gets only its name row.
                Call gSubImprimeComiss(db, lngFlaComiss)
            End If

            ' The content panel is made visible only after all tables have been added to
            ' Content_scroll; the failure branch shows the error panel instead.
            PnlContent2.Visible = True

            ' Closing here is safe for the report because gSubImprimeComiss has already run its
            ' COMMIT on this same connection.
            db.Close()
            '
        Else
            Me.pnlErro.Visible = True
            Me.lblErro.Text = gsErro
        End If
    End Sub

    ''' <summary>
    ''' Builds one page-break DIV per salon and assistant, each holding a table with a header, a
    ''' name row, one row per service and a totals row. vModo selects both the SQL columns and the
    ''' table layout: modes 0, 1, 2 and 4 each have their own headers, cells and totals. All queries
    ''' run on the caller's connection vDbSys inside a transaction opened and committed here.
    ''' </summary>
    Public Sub gSubImprimeComiss(ByVal vDbSys As SqlConnection, ByVal vModo As Integer)
        '
        Dim db         As SqlConnection
        Dim dbr        As SqlDataReader
        Dim objTable   As Table
        Dim objCell    As TableCell
        Dim dbCodProf  As String
        Dim dbCodAju   As String
        Dim dbNomProf  As String
        Dim dbSalao    As String
        Dim objDiv     As HtmlGenericControl
        Dim dbDataDe   As String
        Dim dbDataAte  As String
        Dim dbCodigo   As String
        Dim dbTitulo   As String
        Dim objRow     As TableRow
        Dim dbCont     As Integer
        Dim dbSQL      As String
        Dim dbTotVis   As Decimal = 0.00
        Dim dbTotPra   As Decimal = 0.00
        Dim dbTotVisP  As Decimal = 0.00
        Dim dbTotPraP  As Decimal = 0.00
        Dim dbTotal    As Decimal = 0.00
        Dim dbTDeb     As Decimal = 0.00
        Dim dbTCar     As Decimal = 0.00
        Dim dbTotPos   As Decimal = 0.00
        Dim dbTotDesc  As Decimal = 0.00
        '
        dbDataDe = Request.QueryString("DataDe")
        ' The dates arrive as text in DD/MM/YYYY form; the Mid positions below depend on that
        ' layout. cboProfiss carries the assistant code passed to the stored procedure.
        dbDataAte = Request.QueryString("DataAte")
        dbCodProf = Request.QueryString("cboProfiss")
        '
        dbTitulo = ""
        objDiv = New HtmlGenericControl("DIV")
        objTable = New Table
        objRow = New TableRow
        objCell = New TableCell
        '
        dbTitulo = "Comissão - Assistente: Período de " & dbDataDe & " até " & dbDataAte
        '
        Me.header_print.InnerText = dbTitulo
        '
        dbDataDe = Mid(dbDataDe, 7, 4) & Mid(dbDataDe, 4, 2) & Mid(dbDataDe, 1, 2)
        ' The dates are reordered from DD/MM/YYYY to YYYYMMDD by taking characters 7-10, then 4-5,
        ' then 1-2. The title above was built before this step, so it still shows the dates as
        ' typed.
        dbDataAte = Mid(dbDataAte, 7, 4) & Mid(dbDataAte, 4, 2) & Mid(dbDataAte, 1, 2)
        dbSQL = ""
        ' Single quotes in the dates and assistant code are doubled so that each stays inside its
        ' string literal. gSalaoCorr is inserted as it is.
        dbSQL = dbSQL & "EXEC CriaComissaoAju "
        dbSQL = dbSQL & "   @DtaIni  = '" & Replace(dbDataDe, "'", "''") & "', "
        dbSQL = dbSQL & "   @DtaFim  = '" & Replace(dbDataAte, "'", "''") & "', "
        dbSQL = dbSQL & "   @Salao   = '" & gSalaoCorr & "' , "
        dbSQL = dbSQL & "   @CodAju  = '" & Replace(dbCodProf, "'", "''") & "' "
        ' CriaComissaoAju fills global temporary tables, shared by every connection: it runs in
        ' one transaction with the reading below, so another run waits until this one has read them.
        gSubExecutaSQL(vDbSys, "BEGIN TRANSACTION")
        ' The stored procedure must run before the SELECT below, because it fills
        ' ##ApuraTotalServAju and ##ApuraTotalPrazoServAju, which the SELECT reads.
        modDB.gSubExecutaSQL(vDbSys, dbSQL)
        '
        dbSQL = ""
        ' The shared part of the SELECT yields one row per salon, assistant code, service,
        ' assistant name and professional name.
        dbSQL = dbSQL & "SELECT  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.CodAju    AS CodAju,    "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.Salao     AS Salao,  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.SERV      AS Serv,  "
        ' The assistant's name is taken from HICDFUNC; when no row matches there, HICDFUNC_OLD is
        ' used.
        dbSQL = dbSQL & "   COALESCE(HICDFUNC.NOME, HICDFUNC_OLD.NOME)   AS  NOME,  "
        dbSQL = dbSQL & "   HICDFUNCPRO.NOME AS NOMEPROF, "
        ' ESPECIFICA is wrapped in MAX because it is not part of the GROUP BY list.
        dbSQL = dbSQL & "   MAX(HICADSRV.ESPECIFICA) AS ESPECIFICA,   "
        dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.QtdServ)           AS Qtde ,  "

        ' Mode 4 columns are built on the gross VlrTot and on the VlrCre, VlrDeb and VlrChq
        ' amounts from the prazo table, not on the Com fields. This branch returns no TxaDebito or
        ' TxaCartao.
        If vModo = 4 Then
            dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.VlrTot)          AS ValorTotal, "
            dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.VlrTotCom)       AS ValorTotalCom, "
            dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.VlrDesEstac)     AS VlrDesEstac, "
            dbSQL = dbSQL & "   SUM(##ApuraTotalPrazoServAju.VlrCre)     AS VlrCartaoCom, "
            ' VlrVistaCom2 is the gross value minus credit and debit. For example, VlrTot 200,
            ' VlrCre 50 and VlrDeb 30 give 120.
            dbSQL = dbSQL & "   SUM(( "
            dbSQL = dbSQL & "      ##ApuraTotalServAju.VlrTot -  "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrCre -  "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrDeb   "
            dbSQL = dbSQL & "   )) AS VlrVistaCom2, "

            dbSQL = dbSQL & "   SUM(( "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrCre "
            dbSQL = dbSQL & "   )) AS VlrCreCom, "

            dbSQL = dbSQL & "   SUM(( "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrDeb "
            dbSQL = dbSQL & "   )) AS VlrDebCom, "

            ' VlrPrazoCom is a constant 0 in every mode, so any sum or test that uses it gets
            ' nothing from it.
            dbSQL = dbSQL & "   0 AS VlrPrazoCom,  "

            dbSQL = dbSQL & "   SUM(( "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrCre + "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrChq "
            dbSQL = dbSQL & "   ))  AS VlrPrazoComPos "
        Else
            ' Mode 2 subtracts the received amounts (VlrRec, VlrRecCom) from both totals. If every
            ' joined VlrRec is NULL, the second SUM is NULL and so is the difference.
            If vModo = 2 Then
                dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.VlrTot)    - SUM(##ApuraTotalPrazoServAju.VlrRec)       AS ValorTotal, "
                dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.VlrTotCom) - SUM(##ApuraTotalPrazoServAju.VlrRecCom) AS ValorTotalCom, "
                dbSQL = dbSQL & "   SUM(##ApuraTotalPrazoServAju.VlrCreCom)    AS VlrCartaoCom, "
            Else
                ' Modes 0 and 1, and any other value except 2 and 4, take the totals without
                ' subtracting anything.
                dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.VlrTot)           AS ValorTotal, "
                dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.VlrTotCom)        AS ValorTotalCom, "
                dbSQL = dbSQL & "   SUM(##ApuraTotalPrazoServAju.VlrCreCom)   AS VlrCartaoCom, "
            End If
            dbSQL = dbSQL & "   SUM(##ApuraTotalPrazoServAju.VlrChqCom)    AS VlrChequeCom, "
            dbSQL = dbSQL & "   SUM(##ApuraTotalPrazoServAju.VlrPenCom)    AS VlrCaixaCom, "

            ' VlrVistaCom is the commission left after the card, cheque, pending and received
            ' commissions are removed. For example, 100 - 30 - 10 - 5 - 0 gives 55. A service row
            ' with no prazo match makes the expression NULL, and SUM skips it.
            dbSQL = dbSQL & "   SUM(( "
            dbSQL = dbSQL & "      ##ApuraTotalServAju.VlrTotCom -  "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrCreCom -  "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrChqCom - "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrPenCom -   "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrRecCom "
            dbSQL = dbSQL & "   )) AS VlrVistaCom, "

            ' VlrPrazoComPos is the card plus cheque commission. It feeds the "Cartão no mes"
            ' column in mode 0 and is added to the commission in mode 1.
            dbSQL = dbSQL & "   SUM(( "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrCreCom + "
            dbSQL = dbSQL & "      ##ApuraTotalPrazoServAju.VlrChqCom "
            dbSQL = dbSQL & "   ))  AS VlrPrazoComPos, "
            dbSQL = dbSQL & "   0 AS VlrPrazoCom,  "

            ' The debit and card fees are returned only in this non-4 branch. Modes 1 and 2 read
            ' them as TxaDebito and TxaCartao.
            dbSQL = dbSQL & "   SUM(##ApuraTotalPrazoServAju.TxaDeb) AS TxaDebito,  "
            dbSQL = dbSQL & "   SUM(##ApuraTotalPrazoServAju.TxaCre) AS TxaCartao  "
        End If

        dbSQL = dbSQL & "FROM  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju "
        ' The LEFT JOINs keep every temp-table row even when no salon movement, service, employee
        ' or prazo row matches. Missing names or descriptions therefore come through as NULL
        ' rather than dropping the row.
        dbSQL = dbSQL & "   LEFT JOIN HIMVCORP "
        dbSQL = dbSQL & "     ON HIMVCORP.Salao  = ##ApuraTotalServAju.Salao AND "
        dbSQL = dbSQL & "        HIMVCORP.Codigo = ##ApuraTotalServAju.Codigo "
        dbSQL = dbSQL & "   LEFT JOIN HICADSRV "
        dbSQL = dbSQL & "     ON HICADSRV.CODIGO = ##ApuraTotalServAju.SERV "
        dbSQL = dbSQL & "   LEFT JOIN HICDFUNC "
        dbSQL = dbSQL & "     ON HICDFUNC.Codigo = ##ApuraTotalServAju.CodAju AND "
        dbSQL = dbSQL & "        HICDFUNC.Salao  = ##ApuraTotalServAju.Salao "
        dbSQL = dbSQL & "   LEFT JOIN HICDFUNC_OLD "
        dbSQL = dbSQL & "     ON HICDFUNC_OLD.Codigo = ##ApuraTotalServAju.CodAju AND "
        dbSQL = dbSQL & "        HICDFUNC_OLD.Salao  = ##ApuraTotalServAju.Salao "
        dbSQL = dbSQL & "   LEFT JOIN HICDFUNC HICDFUNCPRO "
        dbSQL = dbSQL & "     ON HICDFUNCPRO.Codigo = ##ApuraTotalServAju.CodPro AND "
        dbSQL = dbSQL & "        HICDFUNCPRO.Salao  = ##ApuraTotalServAju.Salao "
        ' A prazo row is matched on assistant, salon, code and service together. Amounts therefore
        ' attach only to the exact service line they belong to.
        dbSQL = dbSQL & "   LEFT JOIN ##ApuraTotalPrazoServAju "
        dbSQL = dbSQL & "     ON ##ApuraTotalPrazoServAju.CodAju = ##ApuraTotalServAju.CodAju AND "
        dbSQL = dbSQL & "        ##ApuraTotalPrazoServAju.SALAO   = ##ApuraTotalServAju.SALAO   AND "
        dbSQL = dbSQL & "        ##ApuraTotalPrazoServAju.CODIGO  = ##ApuraTotalServAju.CODIGO  AND "
        dbSQL = dbSQL & "        ##ApuraTotalPrazoServAju.SERV    = ##ApuraTotalServAju.SERV "
        ' Every non-aggregated column in the SELECT must appear in this list. Adding a plain
        ' column above means adding it here too.
        dbSQL = dbSQL & "GROUP BY "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.Salao, "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.CodAju, "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.SERV, "
        dbSQL = dbSQL & "   COALESCE(HICDFUNC.NOME, HICDFUNC_OLD.NOME) , "
        dbSQL = dbSQL & "   HICDFUNCPRO.Nome "

        ' Ordering by salon and then assistant code keeps each assistant's rows together. The
        ' grouping loop below depends on this, because it starts a new table as soon as either key
        ' changes.
        dbSQL = dbSQL & "ORDER BY  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.Salao, "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.CodAju, "
        dbSQL = dbSQL & "   COALESCE(HICDFUNC.NOME, HICDFUNC_OLD.NOME) ,   "
        dbSQL = dbSQL & "   HICDFUNCPRO.NOME ,  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.SERV   "

        '
        dbCont = 0
        '
        If gSubOpenDynaset(vDbSys, dbSQL, dbr) Then
            ' The first row is read before the loops start. dbEof tracks whether the reader is
            ' positioned on a valid row.
            Dim dbEof As Boolean = True
            If dbr.Read Then
                dbEof = False
            Else
                dbEof = True
            End If
            ' The outer loop builds one table per salon and assistant code. It never reads a row
            ' itself: the inner loop stops on the first row of the next group and leaves that row
            ' current for the next pass.
            While Not dbEof
                '
                dbSalao = gFunMostra(dbr, "Salao", "")
                dbNomProf = gFunMostra(dbr, "Nome", "")
                dbCodAju = gFunMostra(dbr, "CodAju", "")
                ' Each group gets a fresh DIV with the PageBreak class and a fresh table, so every
                ' assistant ends up in its own block.
                objDiv = New HtmlGenericControl("DIV")
                objDiv.Attributes.Add("class", "PageBreak")
                objTable = New Table
                objTable.CssClass = "tblDetalhe"
                objTable.CellPadding = 0
                objTable.CellSpacing = 0
                objTable.Width = Unit.Percentage(100)
                objTable.BorderWidth = Unit.Pixel(0)
                objTable.HorizontalAlign = HorizontalAlign.Center
                '
                If vModo = 0 Then
                    Dim objTableHeaderRow As TableRow
                    Dim objTableHeaderCell As TableCell
                    objTableHeaderRow = New TableRow()
                    objTableHeaderRow.TableSection = TableRowSection.TableHeader
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    ' Trim(360) turns the number into the text "360", which gives a width of
                    ' "360px".
                    objTableHeaderCell.Style.Add("width", Trim(360) & "px")
                    objTableHeaderCell.Text = "Servico"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(60) & "px")
                    objTableHeaderCell.Text = "Qtde"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Comissão Vista"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Comissão Prazo"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Total"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Cartão no mes"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Faturamento"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTable.Rows.Add(objTableHeaderRow)
                ElseIf vModo = 1 Then
                    Dim objTableHeaderRow As TableRow
                    Dim objTableHeaderCell As TableCell
                    objTableHeaderRow = New TableRow()
                    objTableHeaderRow.TableSection = TableRowSection.TableHeader
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(360) & "px")
                    objTableHeaderCell.Text = "Servico"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(60) & "px")
                    objTableHeaderCell.Text = "Qtde"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Comissão"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Taxa"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Total"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Faturamento"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTable.Rows.Add(objTableHeaderRow)
                ElseIf vModo = 2 Then
                    Dim objTableHeaderRow As TableRow
                    Dim objTableHeaderCell As TableCell
                    objTableHeaderRow = New TableRow()
                    objTableHeaderRow.TableSection = TableRowSection.TableHeader
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(360) & "px")
                    objTableHeaderCell.Text = "Servico"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(60) & "px")
                    objTableHeaderCell.Text = "Qtde"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Vlr Total"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Comissão(Total)"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Comissão(Cred)"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Taxa(Cre)"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Taxa(Deb)"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTable.Rows.Add(objTableHeaderRow)
                ElseIf vModo = 4 Then
                    Dim objTableHeaderRow As TableRow
                    Dim objTableHeaderCell As TableCell
                    objTableHeaderRow = New TableRow()
                    objTableHeaderRow.TableSection = TableRowSection.TableHeader
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(360) & "px")
                    objTableHeaderCell.Text = "Servico"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(60) & "px")
                    objTableHeaderCell.Text = "Qtde"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Comissão Vista"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Comissão Credito"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Comissão Debito"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Total"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Faturamento"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTable.Rows.Add(objTableHeaderRow)

                    ' Desc.Salao is appended to the header row object created above. This brings
                    ' mode 4 to eight header cells, matching its eight body cells.
                    objTableHeaderCell = New TableCell
                    objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                    objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                    objTableHeaderCell.Text = "Desc.Salao"
                    objTableHeaderRow.Cells.Add(objTableHeaderCell)
                    objTable.Rows.Add(objTableHeaderRow)
                End If

                '
                '
                objRow = New TableRow()
                ' The name row shows the assistant name from the group's first row, across the
                ' full width of the table.
                objRow.Attributes.Add("class", "tdHeadProf")
                objCell = New TableCell
                objCell.Text = "Profissional : " & dbNomProf
                ' Each ColumnSpan equals the column count of its mode's layout. A mode with no
                ' branch here leaves the cell at a single column.
                If vModo = 0 Then
                    objCell.ColumnSpan = 7
                ElseIf vModo = 1 Then
                    objCell.ColumnSpan = 6
                ElseIf vModo = 2 Then
                    objCell.ColumnSpan = 7
                ElseIf vModo = 4 Then
                    objCell.ColumnSpan = 8
                End If
                objCell.Style.Add("text-align", "left")
                objRow.Cells.Add(objCell)
                objTable.Rows.Add(objRow)
                '
                dbTotVis = 0.00
                dbTotVisP = 0.00
                dbTotPra = 0.00
                dbTotPraP = 0.00
                dbTotal = 0.00
                dbTDeb = 0.00
                dbTCar = 0.00
                dbTotPos = 0.00
                dbTotDesc = 0.00

                ' Resetting dbCont makes the alternating row stripes start over in each table.
                dbCont = 0
                '
                ' Desfolhando o Arquivo ....
                '
                While Not dbEof
                    '
                    If dbSalao <> gFunMostra(dbr, "SALAO", "") Or dbCodAju <> gFunMostra(dbr, "CodAju", "") Then
                        Exit While
                    End If
                    ' Mode 0 adds the amounts to the totals before the visibility test below. A
                    ' row that is not displayed is still counted.
                    If vModo = 0 Then
                        dbTotVis = dbTotVis + gFunMostra(dbr, "VlrVistaCom", 0)
                        dbTotPra = dbTotPra + gFunMostra(dbr, "VlrPrazoCom", 0)
                        dbTotPraP = dbTotPraP + gFunMostra(dbr, "VlrPrazoComPos", 0)
                        dbTotal = dbTotal + gFunMostra(dbr, "ValorTotal", 0)

                        ' A service row is drawn only if at least one of these values is nonzero.
                        ' A row where all of them are zero but ValorTotal is not still raises the
                        ' Faturamento total without showing a line.
                        If gFunMostra(dbr, "VlrVistaCom", 0) <> 0 Or _
                           gFunMostra(dbr, "VlrPrazoCom", 0) <> 0 Or _
                           gFunMostra(dbr, "VlrPrazoComPos", 0) <> 0 Or _
                           gFunMostra(dbr, "Qtde", 0) <> 0 Or _
                           gFunMostra(dbr, "ValorTotalCom", 0) <> 0 Then
                            '
                            objRow = New TableRow()
                            objRow.Attributes.Add("class", "tdDetTd")
                            ' Rows are tagged "tipo" 1 or 2 in turn: an even dbCont gives 1 and an
                            ' odd one gives 2. Only rows that are actually drawn advance the
                            ' counter.
                            If dbCont Mod 2 = 0 Then
                                objRow.Attributes.Add("tipo", "1")
                            Else
                                objRow.Attributes.Add("tipo", "2")
                            End If
                            dbCont = dbCont + 1
                            objCell = New TableCell
                            ' The service cell shows the service code and its description joined
                            ' by a hyphen.
                            objCell.Text = gFunMostra(dbr, "Serv", "") + "-" + gFunMostra(dbr, "ESPECIFICA", "")
                            objCell.Style.Add("text-align", "left")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            ' VB Str puts a leading space before a non-negative number, so a
                            ' quantity of 3 appears as " 3".
                            objCell.Text = Str(gFunMostra(dbr, "Qtde", 0))
                            objCell.Style.Add("text-align", "center")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            ' "#,##0.00" gives grouped thousands and two decimals, so 1234.5
                            ' becomes 1,234.50.
                            objCell.Text = Format(gFunMostra(dbr, "VlrVistaCom", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Format(gFunMostra(dbr, "VlrPrazoCom", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            ' The Total column is VlrVistaCom + VlrPrazoCom. Because the query
                            ' always returns 0 for VlrPrazoCom, it equals the cash commission.
                            objCell.Text = Format((gFunMostra(dbr, "VlrVistaCom", 0) + gFunMostra(dbr, "VlrPrazoCom", 0)), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Format(gFunMostra(dbr, "VlrPrazoComPos", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Format(gFunMostra(dbr, "ValorTotal", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            '
                            objTable.Rows.Add(objRow)
                        End If
                    ElseIf vModo = 1 Then
                        ' In mode 1, dbTotVis collects the commission (cash plus card and cheque),
                        ' dbTotPra collects the debit and card fees, and dbTotal collects the
                        ' billed value.
                        dbTotVis = dbTotVis + gFunMostra(dbr, "VlrVistaCom", 0) + gFunMostra(dbr, "VlrPrazoComPos", 0)
                        dbTotPra = dbTotPra + gFunMostra(dbr, "TxaDebito", 0) + gFunMostra(dbr, "TxaCartao", 0)
                        dbTotal = dbTotal + gFunMostra(dbr, "ValorTotal", 0)

                        If gFunMostra(dbr, "VlrVistaCom", 0) <> 0 Or _
                           gFunMostra(dbr, "VlrPrazoCom", 0) <> 0 Or _
                           gFunMostra(dbr, "VlrPrazoComPos", 0) <> 0 Or _
                           gFunMostra(dbr, "Qtde", 0) <> 0 Or _
                           gFunMostra(dbr, "ValorTotalCom", 0) <> 0 Then
                            '
                            objRow = New TableRow()
                            objRow.Attributes.Add("class", "tdDetTd")
                            If dbCont Mod 2 = 0 Then
                                objRow.Attributes.Add("tipo", "1")
                            Else
                                objRow.Attributes.Add("tipo", "2")
                            End If
                            dbCont = dbCont + 1
                            objCell = New TableCell
                            objCell.Text = gFunMostra(dbr, "Serv", "") + "-" + gFunMostra(dbr, "ESPECIFICA", "")
                            objCell.Style.Add("text-align", "left")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Str(gFunMostra(dbr, "Qtde", 0))
                            objCell.Style.Add("text-align", "center")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            ' The Comissão cell adds VlrVistaCom and VlrPrazoComPos. For example,
                            ' 100 + 50 shows 150.00.
                            objCell.Text = Format((gFunMostra(dbr, "VlrVistaCom", 0) + gFunMostra(dbr, "VlrPrazoComPos", 0)), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            ' The Taxa cell is the sum of the two fees. For example, 3 + 2 shows
                            ' 5.00.
                            objCell.Text = Format((gFunMostra(dbr, "TxaDebito", 0) + gFunMostra(dbr, "TxaCartao", 0)), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            ' The Total cell is commission minus fees. Continuing the example, 150
                            ' - 5 shows 145.00.
                            objCell.Text = Format((gFunMostra(dbr, "VlrVistaCom", 0) + gFunMostra(dbr, "VlrPrazoComPos", 0)) - (gFunMostra(dbr, "TxaDebito", 0) + gFunMostra(dbr, "TxaCartao", 0)), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Format(gFunMostra(dbr, "ValorTotal", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            '
                            objTable.Rows.Add(objRow)
                        End If
                    ElseIf vModo = 2 Then
                        ' Mode 2 has no visibility test: every grouped row is drawn and counted.
                        ' dbTotVis holds the total commission and dbTotPra the credit commission.
                        dbTotal = dbTotal + gFunMostra(dbr, "ValorTotal", 0)
                        dbTotVis = dbTotVis + gFunMostra(dbr, "ValorTotalCom", 0)
                        dbTotPra = dbTotPra + gFunMostra(dbr, "VlrCartaoCom", 0)
                        dbTCar = dbTCar + gFunMostra(dbr, "TxaCartao", 0)
                        dbTDeb = dbTDeb + gFunMostra(dbr, "TxaDebito", 0)
                        '
                        objRow = New TableRow()
                        objRow.Attributes.Add("class", "tdDetTd")
                        If dbCont Mod 2 = 0 Then
                            objRow.Attributes.Add("tipo", "1")
                        Else
                            objRow.Attributes.Add("tipo", "2")
                        End If
                        dbCont = dbCont + 1
                        objCell = New TableCell
                        objCell.Text = gFunMostra(dbr, "Serv", "") + "-" + gFunMostra(dbr, "ESPECIFICA", "")
                        objCell.Style.Add("text-align", "left")
                        objRow.Cells.Add(objCell)
                        objCell = New TableCell
                        objCell.Text = Str(gFunMostra(dbr, "Qtde", 0))
                        objCell.Style.Add("text-align", "center")
                        objRow.Cells.Add(objCell)
                        objCell = New TableCell
                        ' The cells follow the mode 2 header order: value, total commission,
                        ' credit commission, credit fee and debit fee.
                        objCell.Text = Format(gFunMostra(dbr, "ValorTotal", 0), "#,##0.00")
                        objCell.Style.Add("text-align", "right")
                        objRow.Cells.Add(objCell)
                        objCell = New TableCell
                        objCell.Text = Format(gFunMostra(dbr, "ValorTotalCom", 0), "#,##0.00")
                        objCell.Style.Add("text-align", "right")
                        objRow.Cells.Add(objCell)
                        objCell = New TableCell
                        objCell.Text = Format(gFunMostra(dbr, "VlrCartaoCom", 0), "#,##0.00")
                        objCell.Style.Add("text-align", "right")
                        objRow.Cells.Add(objCell)
                        objCell = New TableCell
                        objCell.Text = Format(gFunMostra(dbr, "TxaCartao", 0), "#,##0.00")
                        objCell.Style.Add("text-align", "right")
                        objRow.Cells.Add(objCell)
                        objCell = New TableCell
                        objCell.Text = Format(gFunMostra(dbr, "TxaDebito", 0), "#,##0.00")
                        objCell.Style.Add("text-align", "right")
                        objRow.Cells.Add(objCell)
                        '
                        objTable.Rows.Add(objRow)

                    ElseIf vModo = 4 Then

                        ' In mode 4, dbTotVis sums VlrVistaCom2, dbTotPra sums credit, dbTotVisP
                        ' sums debit, dbTotDesc sums the salon discount, and dbTotPraP sums all
                        ' three parts.
                        dbTotVis = dbTotVis + gFunMostra(dbr, "VlrVistaCom2", 0)
                        dbTotPra = dbTotPra + gFunMostra(dbr, "VlrCreCom", 0)
                        dbTotVisP = dbTotVisP + gFunMostra(dbr, "VlrDebCom", 0)
                        dbTotDesc = dbTotDesc + gFunMostra(dbr, "VlrDesEstac", 0)
                        dbTotPraP = dbTotPraP + gFunMostra(dbr, "VlrVistaCom2", 0) + gFunMostra(dbr, "VlrCreCom", 0) + gFunMostra(dbr, "VlrDebCom", 0)
                        dbTotal = dbTotal + gFunMostra(dbr, "ValorTotal", 0)

                        ' The visibility test uses VlrVistaCom2 where the other modes use
                        ' VlrVistaCom. VlrPrazoCom is always 0 here, and VlrPrazoComPos is credit
                        ' plus cheque.
                        If gFunMostra(dbr, "VlrVistaCom2", 0) <> 0 Or _
                           gFunMostra(dbr, "VlrPrazoCom", 0) <> 0 Or _
                           gFunMostra(dbr, "VlrPrazoComPos", 0) <> 0 Or _
                           gFunMostra(dbr, "Qtde", 0) <> 0 Or _
                           gFunMostra(dbr, "ValorTotalCom", 0) <> 0 Then
                            '
                            objRow = New TableRow()
                            objRow.Attributes.Add("class", "tdDetTd")
                            If dbCont Mod 2 = 0 Then
                                objRow.Attributes.Add("tipo", "1")
                            Else
                                objRow.Attributes.Add("tipo", "2")
                            End If
                            dbCont = dbCont + 1
                            objCell = New TableCell
                            objCell.Text = gFunMostra(dbr, "Serv", "") + "-" + gFunMostra(dbr, "ESPECIFICA", "")
                            objCell.Style.Add("text-align", "left")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Str(gFunMostra(dbr, "Qtde", 0))
                            objCell.Style.Add("text-align", "center")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Format(gFunMostra(dbr, "VlrVistaCom2", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Format(gFunMostra(dbr, "VlrCreCom", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Format(gFunMostra(dbr, "VlrDebCom", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)

                            objCell = New TableCell
                            ' The Total cell adds cash, credit and debit. With the earlier
                            ' example, 120 + 50 + 30 shows 200.00, which equals VlrTot when the
                            ' prazo row is present.
                            objCell.Text = Format(gFunMostra(dbr, "VlrVistaCom2", 0) + gFunMostra(dbr, "VlrCreCom", 0) + gFunMostra(dbr, "VlrDebCom", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Format(gFunMostra(dbr, "ValorTotal", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            objCell = New TableCell
                            objCell.Text = Format(gFunMostra(dbr, "VlrDesEstac", 0), "#,##0.00")
                            objCell.Style.Add("text-align", "right")
                            objRow.Cells.Add(objCell)
                            '
                            objTable.Rows.Add(objRow)
                        End If

                    End If
                    ' The reader advances once per row. When no rows remain, dbEof ends the inner
                    ' loop and then the outer loop.
                    If dbr.Read Then
                        dbEof = False
                    Else
                        dbEof = True
                    End If
                    '
                End While
                '
                ' Total dos profissionais ...
                '
                If vModo = 0 Then

                    objRow = New TableRow()
                    objRow.Attributes.Add("class", "tdTotProf")
                    objCell = New TableCell
                    objCell.Text = "Total"
                    objCell.Style.Add("text-align", "left")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = ""
                    objCell.Style.Add("text-align", "center")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotVis, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotPra, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    ' Mode 0's Total is cash plus prazo commission. Since the prazo sum is always
                    ' 0, it shows the same value as the cash column.
                    objCell.Text = Format(dbTotPra + dbTotVis, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotPraP, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotal, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)

                    objTable.Rows.Add(objRow)
                ElseIf vModo = 1 Then

                    objRow = New TableRow()
                    objRow.Attributes.Add("class", "tdTotProf")
                    objCell = New TableCell
                    objCell.Text = "Total"
                    objCell.Style.Add("text-align", "left")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = ""
                    objCell.Style.Add("text-align", "center")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotVis, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotPra, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    ' Mode 1's Total is commission minus fees, matching the per-row Total cells.
                    ' For example, 150 - 5 gives 145.00.
                    objCell.Text = Format(dbTotVis - dbTotPra, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotal, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)

                    objTable.Rows.Add(objRow)
                ElseIf vModo = 2 Then

                    objRow = New TableRow()
                    objRow.Attributes.Add("class", "tdTotProf")
                    objCell = New TableCell
                    objCell.Text = "Total"
                    objCell.Style.Add("text-align", "left")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = ""
                    objCell.Style.Add("text-align", "center")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    ' Mode 2's totals follow its header order: value, total commission, credit
                    ' commission, credit fee and debit fee.
                    objCell.Text = Format(dbTotal, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotVis, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotPra, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTCar, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTDeb, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    '
                    objTable.Rows.Add(objRow)
                ElseIf vModo = 4 Then

                    objRow = New TableRow()
                    objRow.Attributes.Add("class", "tdTotProf")
                    objCell = New TableCell
                    objCell.Text = "Total"
                    objCell.Style.Add("text-align", "left")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = ""
                    objCell.Style.Add("text-align", "center")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    ' Mode 4's totals are cash, credit and debit, then their sum under Total, then
                    ' the billed value and the salon discount.
                    objCell.Text = Format(dbTotVis, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotPra, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotVisP, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotPraP, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotal, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Format(dbTotDesc, "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    '
                    objTable.Rows.Add(objRow)
                End If
                '
                objDiv.Controls.Add(objTable)
                Me.Content_scroll.Controls.Add(objDiv)
                '
            End While
            '
            dbr.Close()
            '
        End If
        ' The commit closes the transaction opened before the stored procedure. It runs whether or
        ' not the SELECT opened, and after dbr has been closed on the success path.
        gSubExecutaSQL(vDbSys, "COMMIT TRANSACTION")
    End Sub

    ''' <summary>
    ''' A simpler variant with four columns: service, quantity, an optional Faturamento value and
    ''' commission. It runs the same stored procedure inside its own transaction, but groups rows
    ''' into tables by salon and assistant name rather than by assistant code.
    ''' </summary>
    Public Sub gSubImprimeComissVista(ByVal vDbSys As SqlConnection)
        '
        Dim db         As SqlConnection
        Dim dbr        As SqlDataReader
        Dim objTable   As Table
        Dim objCell    As TableCell
        Dim dbCodProf  As String
        Dim dbCodAju   As String
        Dim dbNomProf  As String
        Dim dbSalao    As String
        Dim objDiv     As HtmlGenericControl
        Dim dbDataDe   As String
        Dim dbDataAte  As String
        Dim dbCodigo   As String
        Dim dbTitulo   As String
        Dim objRow     As TableRow
        Dim dbCont     As Integer
        Dim dbSQL      As String
        Dim dbTotFat   As Decimal = 0.00
        Dim dbTotPro   As Decimal = 0.00
        Dim dbVista    As String
        '
        dbVista = Request.QueryString("chkFlaFatura")
        dbDataDe = Request.QueryString("DataDe")
        dbDataAte = Request.QueryString("DataAte")
        dbCodAju = Request.QueryString("cboProfiss")
        '
        dbTitulo = ""
        objDiv = New HtmlGenericControl("DIV")
        objTable = New Table
        objRow = New TableRow
        objCell = New TableCell
        '
        dbTitulo = "Comissão - Profissional: Período de " & dbDataDe & " até " & dbDataAte
        '
        Me.header_print.InnerText = dbTitulo
        '
        dbDataDe = Mid(dbDataDe, 7, 4) & Mid(dbDataDe, 4, 2) & Mid(dbDataDe, 1, 2)
        ' The dates are reordered from DD/MM/YYYY to YYYYMMDD in the same way as in
        ' gSubImprimeComiss, after the title has used them as typed.
        dbDataAte = Mid(dbDataAte, 7, 4) & Mid(dbDataAte, 4, 2) & Mid(dbDataAte, 1, 2)
        dbSQL = ""
        dbSQL = dbSQL & "EXEC CriaComissaoAju "
        dbSQL = dbSQL & "   @DtaIni  = '" & Replace(dbDataDe, "'", "''") & "', "
        dbSQL = dbSQL & "   @DtaFim  = '" & Replace(dbDataAte, "'", "''") & "', "
        dbSQL = dbSQL & "   @Salao   = '" & gSalaoCorr & "' , "
        dbSQL = dbSQL & "   @CodAju = '" & Replace(dbCodAju, "'", "''") & "' "
        ' CriaComissaoAju fills global temporary tables, shared by every connection: it runs in
        ' one transaction with the reading below, so another run waits until this one has read them.
        gSubExecutaSQL(vDbSys, "BEGIN TRANSACTION")
        modDB.gSubExecutaSQL(vDbSys, dbSQL)
        '
        dbSQL = ""
        dbSQL = dbSQL & "SELECT  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.CodAju  AS CodAju,  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.Salao   AS Salao, "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.SERV    AS Serv, "
        dbSQL = dbSQL & "   COALESCE(HICDFUNC.NOME, HICDFUNC_OLD.NOME)   AS  NOME, "
        dbSQL = dbSQL & "   HICDFUNCPRO.NOME AS NOMEPROF, "
        dbSQL = dbSQL & "   MAX(HICADSRV.ESPECIFICA) AS ESPECIFICA,  "
        dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.QtdServ)   AS Qtde ,  "
        ' Both values have the received amounts subtracted, as in mode 2. A group whose joined
        ' VlrRecCom or VlrRec values are all NULL gets NULL here.
        dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.VlrTotCom) - SUM(##ApuraTotalPrazoServAju.VlrRecCom) AS ValorTotalCom, "
        dbSQL = dbSQL & "   SUM(##ApuraTotalServAju.VlrTot)    - SUM(##ApuraTotalPrazoServAju.VlrRec)    AS ValorTotal "
        dbSQL = dbSQL & "FROM  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju "
        dbSQL = dbSQL & "   LEFT JOIN HIMVCORP "
        dbSQL = dbSQL & "     ON HIMVCORP.Salao  = ##ApuraTotalServAju.Salao AND  "
        dbSQL = dbSQL & "        HIMVCORP.Codigo = ##ApuraTotalServAju.Codigo  "
        dbSQL = dbSQL & "   LEFT JOIN HICADSRV "
        dbSQL = dbSQL & "     ON HICADSRV.CODIGO = ##ApuraTotalServAju.SERV "
        dbSQL = dbSQL & "   LEFT JOIN HICDFUNC "
        dbSQL = dbSQL & "     ON HICDFUNC.Codigo = ##ApuraTotalServAju.CodAju AND "
        dbSQL = dbSQL & "        HICDFUNC.Salao  = ##ApuraTotalServAju.Salao "
        dbSQL = dbSQL & "   LEFT JOIN HICDFUNC_OLD "
        dbSQL = dbSQL & "     ON HICDFUNC_OLD.Codigo = ##ApuraTotalServAju.CodAju AND "
        dbSQL = dbSQL & "        HICDFUNC_OLD.Salao  = ##ApuraTotalServAju.Salao "
        dbSQL = dbSQL & "   LEFT JOIN HICDFUNC HICDFUNCPRO "
        dbSQL = dbSQL & "     ON HICDFUNCPRO.Codigo = ##ApuraTotalServAju.CodPro AND "
        dbSQL = dbSQL & "        HICDFUNCPRO.Salao  = ##ApuraTotalServAju.Salao "
        dbSQL = dbSQL & "   LEFT JOIN ##ApuraTotalPrazoServAju "
        dbSQL = dbSQL & "     ON ##ApuraTotalPrazoServAju.CodAju = ##ApuraTotalServAju.CodAju AND  "
        dbSQL = dbSQL & "        ##ApuraTotalPrazoServAju.SALAO   = ##ApuraTotalServAju.SALAO   AND "
        dbSQL = dbSQL & "        ##ApuraTotalPrazoServAju.CODIGO  = ##ApuraTotalServAju.CODIGO  AND "
        dbSQL = dbSQL & "        ##ApuraTotalPrazoServAju.SERV    = ##ApuraTotalServAju.SERV "
        dbSQL = dbSQL & "GROUP BY  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.Salao,   "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.CodAju, "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.SERV,   "
        dbSQL = dbSQL & "   COALESCE(HICDFUNC.NOME, HICDFUNC_OLD.NOME) ,"
        dbSQL = dbSQL & "   HICDFUNCPRO.NOME  "
        ' The rows are ordered by salon and then assistant name, which is the key the loop below
        ' splits tables on. Two codes that share a name in the same salon end up in one table.
        dbSQL = dbSQL & "ORDER BY  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.Salao, "
        dbSQL = dbSQL & "   COALESCE(HICDFUNC.NOME, HICDFUNC_OLD.NOME) ,  "
        dbSQL = dbSQL & "   HICDFUNCPRO.NOME ,  "
        dbSQL = dbSQL & "   ##ApuraTotalServAju.SERV "

        '
        dbCont = 0
        '
        If gSubOpenDynaset(vDbSys, dbSQL, dbr) Then
            Dim dbEof As Boolean = True
            If dbr.Read Then
                dbEof = False
            Else
                dbEof = True
            End If
            ' As in gSubImprimeComiss, the outer loop builds one table per group and relies on the
            ' inner loop to leave the next group's first row current.
            While Not dbEof
                '
                dbSalao = gFunMostra(dbr, "Salao", "")
                dbNomProf = gFunMostra(dbr, "Nome", "")
                objDiv = New HtmlGenericControl("DIV")
                objDiv.Attributes.Add("class", "PageBreak")
                objTable = New Table
                objTable.CssClass = "tblDetalhe"
                objTable.CellPadding = 0
                objTable.CellSpacing = 0
                objTable.Width = Unit.Percentage(100)
                objTable.BorderWidth = Unit.Pixel(0)
                objTable.HorizontalAlign = HorizontalAlign.Center
                '
                Dim objTableHeaderRow As TableRow
                Dim objTableHeaderCell As TableCell
                objTableHeaderRow = New TableRow()
                objTableHeaderRow.TableSection = TableRowSection.TableHeader
                objTableHeaderCell = New TableCell
                objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                objTableHeaderCell.Style.Add("width", Trim(360) & "px")
                objTableHeaderCell.Text = "Servico"
                objTableHeaderRow.Cells.Add(objTableHeaderCell)
                objTableHeaderCell = New TableCell
                objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                objTableHeaderCell.Style.Add("width", Trim(60) & "px")
                objTableHeaderCell.Text = "Qtde"
                objTableHeaderRow.Cells.Add(objTableHeaderCell)
                objTableHeaderCell = New TableCell
                objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                ' When Faturamento is off, the header cell is kept with a blank caption so the
                ' table still has four columns.
                If dbVista = "true" Then
                    objTableHeaderCell.Text = "Faturamento"
                Else
                    objTableHeaderCell.Text = " "
                End If
                objTableHeaderRow.Cells.Add(objTableHeaderCell)
                objTableHeaderCell = New TableCell
                objTableHeaderCell.Attributes.Add("class", "tblDetCab tbCenter")
                objTableHeaderCell.Style.Add("width", Trim(96) & "px")
                objTableHeaderCell.Text = "Comissão"
                objTableHeaderRow.Cells.Add(objTableHeaderCell)
                objTable.Rows.Add(objTableHeaderRow)
                '
                objRow = New TableRow()
                objRow.Attributes.Add("class", "tdHeadProf")
                objCell = New TableCell
                objCell.Text = "Assitente : " & dbNomProf
                ' The name row spans all four columns.
                objCell.ColumnSpan = 4
                objCell.Style.Add("text-align", "left")
                objRow.Cells.Add(objCell)
                objTable.Rows.Add(objRow)
                '
                dbTotFat = 0.00
                dbTotPro = 0.00
                '
                ' Desfolhando o Arquivo ....
                '
                While Not dbEof
                    '
                    If dbSalao <> gFunMostra(dbr, "SALAO", "") Or dbNomProf <> gFunMostra(dbr, "Nome", "") Then
                        Exit While
                    End If
                    ' dbTotPro sums ValorTotal, which is shown under Faturamento, and dbTotFat
                    ' sums ValorTotalCom, which is shown under Comissão.
                    dbTotPro = dbTotPro + gFunMostra(dbr, "ValorTotal", 0)
                    dbTotFat = dbTotFat + gFunMostra(dbr, "ValorTotalCom", 0)
                    '
                    objRow = New TableRow()
                    objRow.Attributes.Add("class", "tdDetTd")
                    ' dbCont is set to 0 only once, before the query, so the stripes here continue
                    ' from one table into the next.
                    If dbCont Mod 2 = 0 Then
                        objRow.Attributes.Add("tipo", "1")
                    Else
                        objRow.Attributes.Add("tipo", "2")
                    End If
                    dbCont = dbCont + 1
                    objCell = New TableCell
                    objCell.Text = gFunMostra(dbr, "Serv", "") + "-" + gFunMostra(dbr, "ESPECIFICA", "")
                    objCell.Style.Add("text-align", "left")
                    objRow.Cells.Add(objCell)
                    objCell = New TableCell
                    objCell.Text = Str(gFunMostra(dbr, "Qtde", 0))
                    objCell.Style.Add("text-align", "center")
                    objRow.Cells.Add(objCell)
                    ' When Faturamento is off, an empty cell is still added so the Comissão value
                    ' stays in the fourth column.
                    If dbVista = "true" Then
                        objCell = New TableCell
                        objCell.Text = Format(gFunMostra(dbr, "ValorTotal", 0), "#,##0.00")
                        objCell.Style.Add("text-align", "right")
                        objRow.Cells.Add(objCell)
                    Else
                        objCell = New TableCell
                        objRow.Cells.Add(objCell)
                    End If
                    objCell = New TableCell
                    objCell.Text = Format(gFunMostra(dbr, "ValorTotalCom", 0), "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                    '
                    objTable.Rows.Add(objRow)
                    '
                    If dbr.Read Then
                        dbEof = False
                    Else
                        dbEof = True
                    End If
                    '
                End While
                '
                ' Total dos profissionais ...
                '
                objRow = New TableRow()
                objRow.Attributes.Add("class", "tdTotProf")
                objCell = New TableCell
                objCell.Text = "Total"
                objCell.Style.Add("text-align", "left")
                objRow.Cells.Add(objCell)
                objCell = New TableCell
                objCell.Text = ""
                objCell.Style.Add("text-align", "center")
                objRow.Cells.Add(objCell)
                ' The totals row keeps the same four-column layout, with the Faturamento total
                ' shown only when chkFlaFatura is "true".
                If dbVista = "true" Then
                    objCell = New TableCell
                    objCell.Text = Format((dbTotPro), "#,##0.00")
                    objCell.Style.Add("text-align", "right")
                    objRow.Cells.Add(objCell)
                Else
                    objCell = New TableCell
                    objRow.Cells.Add(objCell)
                End If
                objCell = New TableCell
                objCell.Text = Format((dbTotFat), "#,##0.00")
                objCell.Style.Add("text-align", "right")
                objRow.Cells.Add(objCell)
                '
                objTable.Rows.Add(objRow)
                '
                objDiv.Controls.Add(objTable)
                Me.Content_scroll.Controls.Add(objDiv)
                '
            End While
            '
            dbr.Close()
            '
        End If
        ' The commit ends the transaction opened before CriaComissaoAju. It runs whether or not
        ' the SELECT opened.
        gSubExecutaSQL(vDbSys, "COMMIT TRANSACTION")
    End Sub

End Class
