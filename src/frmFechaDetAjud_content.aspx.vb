' Builds an analytic commission report for assistants over a date range from the query string,
' grouped by salon, assistant and comanda. Page_Load checks the session user and calls
' mSubCarregaTela only on a postback. That method opens a connection with the session credentials
' and runs CriaComissaoAju to fill two global temporary tables. Inside the same transaction it
' selects their joined rows, sorted by salon, assistant and comanda. It then walks the reader with
' nested control breaks, emitting one DIV and table per assistant into Content_scroll. Two stored
' parameters, gnParComVista and gnParRelComissao, choose the columns and how the amounts are
' summed.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class frmFechaDetAjud_content
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request. With no user in session it only redirects to the error page;
    ''' otherwise it builds the report only on a postback, and drives Timer1 from whether this is
    ''' the first request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '/*** Controle de Acesso ***/
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            ' Navigating the parent document rather than this one sends the whole outer page to
            ' the error form when this page is shown inside a frame.
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If
        '/****/
        If IsPostBack Then
            ' The report is built only on postbacks, so the first request renders just the page
            ' shell.
            mSubCarregaTela()
        End If
        ' Timer1 is enabled only on the first request and is switched off on the postback where
        ' the report is built.
        Timer1.Enabled = Not IsPostBack
    End Sub

#Region "Sub e Funções"

    '/*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/
    '/* 123456789012345678901234567890123456789012345678901234567890123456789012345678901234567890123456789012345678901234567890123456789012 */
    '/*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/\*/
    Private Sub mSubCarregaTela()
        Dim oDB As New SqlConnection
        ' When the connection cannot be opened, the Else branch only shows pnlErro with gsErro,
        ' and no SQL runs.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), oDB) Then
            Dim lsSql As String = ""
            Dim odbcRD As SqlDataReader = Nothing
            Try
            Dim Tabela As Table
            Dim Celula As TableCell
            Dim liSalao As String
            Dim liFuncio As String
            Dim lsComanda As String
            Dim llContador As Long
            Dim llqtd As Integer
            Dim LinhaTab As HtmlGenericControl
            Dim Linha As TableRow
            Dim Data_De As String
            Dim Data_Ate As String
            Dim cboProfiss As String
            Dim chkFlaFatura As String
            Dim Comanda As String
            ' Val turns text that is not a number into 0, so such values select the zero branch.
            ' Zero means four amount columns per line (vista, prazo, pendura, card fee); any other
            ' value means the Fatura, % and Comissão layout.
            Dim llComVista As Integer = CInt(Val(gFunPegaParametroSQL(oDB, "gnParComVista", "0")))
            ' This value is consulted only when llComVista is 0: a nonzero value there leaves each
            ' table without its header row.
            Dim llAjuProfi As Integer = CInt(Val(gFunPegaParametroSQL(oDB, "gnParRelComissao", "0")))
            Dim lcTotVistaProf As Decimal
            Dim lcTotPrazoProf As Decimal
            Dim lcTotPenduraProf As Decimal
            Dim lcTotTaxaProf As Decimal
            Dim lcTotVistaComn As Decimal
            Dim lcTotPrazoComn As Decimal
            Dim lcTotPenduraComn As Decimal
            Dim lcTotTaxaComn As Decimal


            ' The Prof totals accumulate over one assistant group and are reset when the next
            ' group starts.
            lcTotVistaProf = 0
            lcTotPrazoProf = 0
            lcTotPenduraProf = 0
            lcTotTaxaProf = 0

            ' The Comn totals accumulate over one comanda and are reset when its heading row is
            ' written.
            lcTotVistaComn = 0
            lcTotPrazoComn = 0
            lcTotPenduraComn = 0
            lcTotTaxaComn = 0


            ' These hold the keys of the group being written. An empty liSalao means no group has
            ' started yet, which is how the first group skips writing a previous total row.
            liSalao = ""
            liFuncio = ""
            Comanda = ""
            llContador = 0

            ' The dates are expected as dd/mm/yyyy text. chkFlaFatura only switches on the Fatura
            ' columns when it is exactly the lowercase text "true".
            Data_De = Request.QueryString("DataDe")
            Data_Ate = Request.QueryString("DataAte")
            chkFlaFatura = Request.QueryString("chkFlaFatura")
            cboProfiss = Request.QueryString("cboProfiss")
            Dim lsNomeRel As String = ""

            ' These first DIV and table objects exist so that the closing total after the loop
            ' always has a table to go into. When no row is read, the output is one total row with
            ' a count of 0 and zero amounts.
            LinhaTab = New System.Web.UI.HtmlControls.HtmlGenericControl("DIV")
            Tabela = New System.Web.UI.WebControls.Table
            Linha = New System.Web.UI.WebControls.TableRow
            Celula = New System.Web.UI.WebControls.TableCell

            ' The title uses the dates as received, before they are reordered below.
            lsNomeRel = "Analítico - Ajudante: Período de " & Data_De & " até " & Data_Ate
            header_print.InnerText = lsNomeRel

            ' Mid is 1-based: characters 7–10, 4–5 and 1–2 turn dd/mm/yyyy into yyyymmdd. Shorter
            ' input yields shorter or empty pieces rather than an error.
            Data_De = Mid(Data_De, 7, 4) & Mid(Data_De, 4, 2) & Mid(Data_De, 1, 2)
            Data_Ate = Mid(Data_Ate, 7, 4) & Mid(Data_Ate, 4, 2) & Mid(Data_Ate, 1, 2)

            'CRIA TABELA TEMPORARIA
            lsSql = ""
            ' Each query-string value has its single quotes doubled so that it stays inside its
            ' SQL literal.
            lsSql = lsSql & "EXEC CriaComissaoAju "
            lsSql = lsSql & "   @DtaIni  = '" & Replace(Data_De, "'", "''") & "', "
            lsSql = lsSql & "   @DtaFim  = '" & Replace(Data_Ate, "'", "''") & "', "
            lsSql = lsSql & "   @Salao   = '" & gSalaoCorr & "' , "
            lsSql = lsSql & "   @CodFunc = '" & Replace(cboProfiss, "'", "''") & "' "
            ' CriaComissaoAju fills global temporary tables, shared by every connection: it runs in
            ' one transaction with the reading below, so another run waits until this one has read them.
            gSubExecutaSQL(oDB, "BEGIN TRANSACTION")
            ' This must run before the SELECT, because the SELECT reads ##ApuraTotalServAju and
            ' ##ApuraTotalPrazoServAju, which the procedure fills.
            gSubExecutaSQL(oDB, lsSql)

            lsSql = ""
            ' Returns one row per line of ##ApuraTotalServAju, with comanda data, service
            ' description, assistant name and any matching deferred-payment amounts attached
            ' through left joins.
            lsSql = lsSql & "SELECT "
            lsSql = lsSql & "   ##ApuraTotalServAju.CodAju AS CodFunc, "
            lsSql = lsSql & "   ##ApuraTotalServAju.Salao,"
            lsSql = lsSql & "   ##ApuraTotalServAju.Codigo,"
            ' The name comes from HICDFUNC, falling back to HICDFUNC_OLD when there is no current
            ' record for that code and salon.
            lsSql = lsSql & "   COALESCE(HICDFUNC.Nome, HICDFUNC_OLD.Nome) AS NomeFunc, "
            lsSql = lsSql & "   HIMVCORP.DATA,"
            lsSql = lsSql & "   HIMVCORP.NOME_CLIEN,"
            lsSql = lsSql & "   ##ApuraTotalServAju.SERV, "
            lsSql = lsSql & "   HICADSRV.ESPECIFICA, "
            lsSql = lsSql & "   ##ApuraTotalServAju.PerCom,"
            lsSql = lsSql & "   ##ApuraTotalServAju.VlrTot           AS ValorTotal,"

            ' In the zero mode the cash amount is the total minus card, cheque, VlrRec and VlrPen.
            ' For example, VlrTot 100, VlrCre 30, VlrChq 20, VlrRec 5 and VlrPen 10 give VlrVista
            ' 35. The commission column follows the same rule using the Com fields.
            If llComVista = 0 Then
                lsSql = lsSql & "   ##ApuraTotalServAju.VlrTot -  COALESCE(##ApuraTotalPrazoServAju.VlrCre,0) -  COALESCE(##ApuraTotalPrazoServAju.VlrChq,0) - COALESCE(##ApuraTotalPrazoServAju.VlrRec,0) - COALESCE(##ApuraTotalPrazoServAju.VlrPen,0) AS VlrVista ,"
                lsSql = lsSql & "   ##ApuraTotalServAju.VlrTotCom -  COALESCE(##ApuraTotalPrazoServAju.VlrCreCom,0) -  COALESCE(##ApuraTotalPrazoServAju.VlrChqCom,0) - COALESCE(##ApuraTotalPrazoServAju.VlrRecCom,0) - COALESCE(##ApuraTotalPrazoServAju.VlrPenCom,0) AS VlrVistaCom ,"
            Else
                ' Otherwise only VlrRec is subtracted, so the same figures give VlrVista 95.
                lsSql = lsSql & "   ##ApuraTotalServAju.VlrTot    -  COALESCE(##ApuraTotalPrazoServAju.VlrRec,0) AS VlrVista ,"
                lsSql = lsSql & "   ##ApuraTotalServAju.VlrTotCom -  COALESCE(##ApuraTotalPrazoServAju.VlrRecCom,0) AS VlrVistaCom ,"
            End If
            ' These deferred columns are passed through without COALESCE, so they carry NULL when
            ' there is no matching deferred row.
            lsSql = lsSql & "   ##ApuraTotalPrazoServAju.VlrCre      AS VlrCartao ,"
            lsSql = lsSql & "   ##ApuraTotalPrazoServAju.VlrChq      AS VlrCheque ,  "
            lsSql = lsSql & "   ##ApuraTotalPrazoServAju.VlrPen      AS VlrCaixa , "
            lsSql = lsSql & "   ##ApuraTotalPrazoServAju.VlrRec      AS VlrPendente ,"
            lsSql = lsSql & "   ##ApuraTotalServAju.VlrTotCom        AS ValorTotalCom,"
            lsSql = lsSql & "   ##ApuraTotalPrazoServAju.VlrCreCom   AS VlrCartaoCom ,"
            lsSql = lsSql & "   ##ApuraTotalPrazoServAju.VlrChqCom   AS VlrChequeCom ,  "
            lsSql = lsSql & "   ##ApuraTotalPrazoServAju.VlrPenCom   AS VlrCaixaCom , "
            lsSql = lsSql & "   ##ApuraTotalPrazoServAju.VlrRecCom   AS VlrPendenteCom ,"
            ' When there is no matching deferred row, the other deferred columns come back as
            ' NULL; the differences above and the fee columns treat them as 0.
            lsSql = lsSql & "   COALESCE(##ApuraTotalPrazoServAju.TxaCre,0) AS TxaCartao, "
            lsSql = lsSql & "   COALESCE(##ApuraTotalPrazoServAju.TxaDeb,0) AS TxaDebito "
            lsSql = lsSql & "FROM "
            lsSql = lsSql & "   ##ApuraTotalServAju "
            lsSql = lsSql & "   LEFT JOIN HIMVCORP "
            lsSql = lsSql & "     ON HIMVCORP.Salao  = ##ApuraTotalServAju.Salao AND  "
            lsSql = lsSql & "        HIMVCORP.Codigo = ##ApuraTotalServAju.Codigo  "
            lsSql = lsSql & "   LEFT JOIN HICADSRV "
            lsSql = lsSql & "     ON HICADSRV.CODIGO = ##ApuraTotalServAju.SERV "
            lsSql = lsSql & "   LEFT JOIN HICDFUNC "
            lsSql = lsSql & "     ON HICDFUNC.Codigo = ##ApuraTotalServAju.CodAju AND "
            lsSql = lsSql & "        HICDFUNC.Salao  = ##ApuraTotalServAju.Salao "
            lsSql = lsSql & "   LEFT JOIN HICDFUNC_OLD "
            lsSql = lsSql & "     ON HICDFUNC_OLD.Codigo = ##ApuraTotalServAju.CodAju AND "
            lsSql = lsSql & "        HICDFUNC_OLD.Salao  = ##ApuraTotalServAju.Salao "
            ' The join matches on assistant, salon, comanda and service, so the deferred amounts
            ' attach to the same service line of the same comanda.
            lsSql = lsSql & "   LEFT JOIN ##ApuraTotalPrazoServAju "
            lsSql = lsSql & "     ON ##ApuraTotalPrazoServAju.CodAju  = ##ApuraTotalServAju.CodAju AND  "
            lsSql = lsSql & "        ##ApuraTotalPrazoServAju.SALAO   = ##ApuraTotalServAju.SALAO   AND "
            lsSql = lsSql & "        ##ApuraTotalPrazoServAju.CODIGO  = ##ApuraTotalServAju.CODIGO  AND "
            lsSql = lsSql & "        ##ApuraTotalPrazoServAju.SERV    = ##ApuraTotalServAju.SERV "
            ' This order is what the control breaks below rely on. Each salon/assistant group and
            ' each comanda within it must arrive as one contiguous run, or they would be split
            ' into repeated tables and headings.
            lsSql = lsSql & "ORDER BY "
            lsSql = lsSql & "   ##ApuraTotalServAju.Salao,   "
            lsSql = lsSql & "   ##ApuraTotalServAju.CodAju, "
            lsSql = lsSql & "   ##ApuraTotalServAju.Codigo   "


            llqtd = 0

            ' When the query cannot be opened, the loop is skipped, while the commit and the final
            ' total row below still run.
            If gSubOpenDynaset(oDB, lsSql, odbcRD) Then
                ' lbEOF mirrors the result of the last Read. Both loops test it, and only the
                ' inner loop advances the reader after this first Read.
                Dim lbEOF As Boolean = True
                If odbcRD.Read Then
                    lbEOF = False
                Else
                    lbEOF = True
                End If
                ' Each outer pass handles one comanda: a possible assistant break, the comanda
                ' heading, the inner loop that consumes its service rows, and the comanda total
                ' row.
                Do Until lbEOF
                    Linha = New System.Web.UI.WebControls.TableRow
                    ' A change of salon or assistant starts a new group. VB's Or evaluates both
                    ' lookups every time.
                    If liSalao <> gFunMostra(odbcRD, "Salao", "") Or liFuncio <> gFunMostra(odbcRD, "CodFunc", "") Then
                        ' This closes the previous group: its total row, then its table into its
                        ' DIV, then the DIV into Content_scroll. The first group has nothing to
                        ' close.
                        If liSalao <> "" Then
                            Linha = New System.Web.UI.WebControls.TableRow
                            Linha.Attributes.Add("class", "tdTotProf")

                            ' inserindo a COLUNA 1(VAZIA) 
                            Celula = New System.Web.UI.WebControls.TableCell
                            Linha.Cells.Add(Celula)

                            ' inserindo a COLUNA 2(VAZIA) 
                            Celula = New System.Web.UI.WebControls.TableCell
                            Linha.Cells.Add(Celula)

                            Celula = New System.Web.UI.WebControls.TableCell
                            ' llContador is incremented once per outer pass, so this count is the
                            ' number of comandas in the group, not the number of service lines.
                            Celula.Text = "TOTAL PROFISSIONAL (" & Trim(llContador) & ")"
                            Celula.Style.Add("text-align", "left")
                            Linha.Cells.Add(Celula)

                            'GAMBIARRA
                            If llComVista = 0 Then

                                Celula = New System.Web.UI.WebControls.TableCell
                                Celula.Text = Format(lcTotVistaProf, "#,##0.00")
                                Celula.Style.Add("text-align", "right")
                                Linha.Cells.Add(Celula)

                                Celula = New System.Web.UI.WebControls.TableCell
                                Celula.Text = Format(lcTotPrazoProf, "#,##0.00")
                                Celula.Style.Add("text-align", "right")
                                Linha.Cells.Add(Celula)

                                Celula = New System.Web.UI.WebControls.TableCell
                                Celula.Text = Format(lcTotPenduraProf, "#,##0.00")
                                Celula.Style.Add("text-align", "right")
                                Linha.Cells.Add(Celula)

                                Celula = New System.Web.UI.WebControls.TableCell
                                Celula.Text = Format(lcTotTaxaProf, "0.0000")
                                Celula.Style.Add("text-align", "right")
                                Linha.Cells.Add(Celula)

                            Else
                                ' In the other mode the Fatura total is shown only when
                                ' chkFlaFatura is "true", and the % cell stays empty.
                                ' lcTotPrazoProf holds the summed commission in this mode.
                                If chkFlaFatura = "true" Then
                                    Celula = New System.Web.UI.WebControls.TableCell
                                    Celula.Text = Format(lcTotVistaProf, "#,##0.00")
                                    Celula.Style.Add("text-align", "right")
                                    Linha.Cells.Add(Celula)
                                    Celula = New System.Web.UI.WebControls.TableCell
                                    Linha.Cells.Add(Celula)
                                Else
                                    ' inserindo a COLUNA 2(VAZIA) 
                                    Celula = New System.Web.UI.WebControls.TableCell
                                    Linha.Cells.Add(Celula)
                                    ' inserindo a COLUNA 3(VAZIA) 
                                    Celula = New System.Web.UI.WebControls.TableCell
                                    Linha.Cells.Add(Celula)
                                End If
                                Celula = New System.Web.UI.WebControls.TableCell
                                Celula.Text = Format(lcTotPrazoProf, "#,##0.00")
                                Celula.Style.Add("text-align", "right")
                                Linha.Cells.Add(Celula)

                            End If

                            Tabela.Rows.Add(Linha)
                            LinhaTab.Controls.Add(Tabela)
                            Content_scroll.Controls.Add(LinhaTab)
                            ' Resets the comanda count for the group that starts below.
                            llContador = 0
                        End If
                        ' The new keys are stored before the comanda test, so the inner loop
                        ' compares against this group.
                        liSalao = gFunMostra(odbcRD, "Salao", "")
                        liFuncio = gFunMostra(odbcRD, "CodFunc", "")
                        LinhaTab = New HtmlGenericControl("DIV") 'Adicionando quebra de página CSS 
                        LinhaTab.Attributes.Add("class", "PageBreak")
                        ' Each group gets its own table, so totals and headers never mix between
                        ' assistants.
                        Tabela = New Table
                        Tabela.CssClass = "tblDetalhe"

                        Tabela.CellPadding = 0
                        Tabela.CellSpacing = 0
                        Tabela.Width = Unit.Percentage(100)
                        Tabela.BorderWidth = Unit.Pixel(0)
                        Tabela.HorizontalAlign = HorizontalAlign.Center

                        ' The zero mode builds a seven-column header (Data, Codigo, Descrição and
                        ' four amounts), which is dropped when llAjuProfi is nonzero. The other
                        ' mode always builds a six-column header ending in Comissão.
                        If llComVista = 0 Then
                            If llAjuProfi = 0 Then
                                Dim Cabecalho As System.Web.UI.WebControls.TableRow
                                Dim ColCabecalho As System.Web.UI.WebControls.TableCell

                                Cabecalho = New System.Web.UI.WebControls.TableRow
                                Cabecalho.TableSection = TableRowSection.TableHeader

                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ' Trim of a number yields its text, so the width here becomes
                                ' "96px".
                                ColCabecalho.Style.Add("width", Trim(96) & "px")
                                ColCabecalho.Text = "Data"
                                Cabecalho.Cells.Add(ColCabecalho)

                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(120) & "px")
                                ColCabecalho.Text = "Codigo"
                                Cabecalho.Cells.Add(ColCabecalho)

                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(240) & "px")
                                ColCabecalho.Text = "Descrição"
                                Cabecalho.Cells.Add(ColCabecalho)

                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(96) & "px")
                                ColCabecalho.Text = "Comissão<br>Vista"
                                Cabecalho.Cells.Add(ColCabecalho)

                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(96) & "px")
                                ColCabecalho.Text = "Comissão<br>Prazo"
                                Cabecalho.Cells.Add(ColCabecalho)

                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(96) & "px")
                                ColCabecalho.Text = "Comissão<br>Pendura"
                                Cabecalho.Cells.Add(ColCabecalho)

                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(96) & "px")
                                ColCabecalho.Text = "Taxa<br>Cartão"
                                Cabecalho.Cells.Add(ColCabecalho)

                                Tabela.Rows.Add(Cabecalho)
                            End If
                        Else
                            Dim Cabecalho As System.Web.UI.WebControls.TableHeaderRow
                            Dim ColCabecalho As System.Web.UI.WebControls.TableCell

                            Cabecalho = New System.Web.UI.WebControls.TableHeaderRow
                            Cabecalho.TableSection = TableRowSection.TableHeader

                            ColCabecalho = New System.Web.UI.WebControls.TableCell
                            ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                            ColCabecalho.Style.Add("width", Trim(96) & "px")
                            ColCabecalho.Text = "Data"
                            Cabecalho.Cells.Add(ColCabecalho)

                            ColCabecalho = New System.Web.UI.WebControls.TableCell
                            ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                            ColCabecalho.Style.Add("width", Trim(120) & "px")
                            ColCabecalho.Text = "Codigo"
                            Cabecalho.Cells.Add(ColCabecalho)

                            ColCabecalho = New System.Web.UI.WebControls.TableCell
                            ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                            ColCabecalho.Style.Add("width", Trim(240) & "px")
                            ColCabecalho.Text = "Descrição"
                            Cabecalho.Cells.Add(ColCabecalho)

                            ' With the Fatura switch off, the two middle header cells are still
                            ' added but left blank, so the columns stay the same.
                            If chkFlaFatura = "true" Then
                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(96) & "px")
                                ColCabecalho.Text = "Fatura"
                                Cabecalho.Cells.Add(ColCabecalho)

                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(60) & "px")
                                ColCabecalho.Text = "%"
                                Cabecalho.Cells.Add(ColCabecalho)
                            Else
                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(96) & "px")
                                ColCabecalho.Text = ""
                                Cabecalho.Cells.Add(ColCabecalho)

                                ColCabecalho = New System.Web.UI.WebControls.TableCell
                                ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                                ColCabecalho.Style.Add("width", Trim(60) & "px")
                                ColCabecalho.Text = ""
                                Cabecalho.Cells.Add(ColCabecalho)
                            End If

                            ColCabecalho = New System.Web.UI.WebControls.TableCell
                            ColCabecalho.Attributes.Add("class", "tblDetCab tbCenter")
                            ColCabecalho.Style.Add("width", Trim(96) & "px")
                            ColCabecalho.Text = "Comissão"
                            Cabecalho.Cells.Add(ColCabecalho)

                            Tabela.Rows.Add(Cabecalho)
                        End If

                        ' Heading row naming the assistant. The name is HTML-encoded, so
                        ' characters such as < appear as text rather than markup.
                        Linha = New System.Web.UI.WebControls.TableRow
                        Linha.Attributes.Add("class", "tdHeadProf")

                        ' inserindo a COLUNA 1(VAZIA) 
                        Celula = New System.Web.UI.WebControls.TableCell
                        Linha.Cells.Add(Celula)

                        ' inserindo a COLUNA 2(VAZIA) 
                        Celula = New System.Web.UI.WebControls.TableCell
                        Linha.Cells.Add(Celula)

                        Celula = New System.Web.UI.WebControls.TableCell
                        Celula.Text = "Profissional : " + Server.HtmlEncode(gFunMostra(odbcRD, "NomeFunc", ""))

                        'GAMBIARRA
                        If llComVista = 0 Then
                            ' The name cell spans 6 columns in the zero mode and 5 in the other,
                            ' following each mode's column count.
                            Celula.ColumnSpan = 6
                        Else
                            Celula.ColumnSpan = 5
                        End If

                        Celula.Style.Add("text-align", "left")
                        Linha.Cells.Add(Celula)

                        Tabela.Rows.Add(Linha)


                        ' The assistant totals are reset only here, after the previous group's
                        ' total row has already been written above.
                        lcTotVistaProf = 0
                        lcTotPrazoProf = 0
                        lcTotPenduraProf = 0
                        lcTotTaxaProf = 0

                        ' Clearing Comanda forces a heading for the first comanda of the new
                        ' group, even when its code equals the last comanda of the previous group.
                        Comanda = ""
                    End If
                    ' Counted once per outer pass, that is, once per comanda.
                    llContador = llContador + 1
                    ' A heading row (date, code, client name) is written when the comanda code
                    ' changes.
                    If Comanda <> (gFunMostra(odbcRD, "Codigo", "")) Then
                        Comanda = gFunMostra(odbcRD, "Codigo", "")

                        Linha = New System.Web.UI.WebControls.TableRow
                        Linha.Attributes.Add("class", "tdHeadElradex")

                        Celula = New System.Web.UI.WebControls.TableCell
                        ' The DATA value is formatted as a two-digit day, month and year.
                        Celula.Text = Format(gFunMostra(odbcRD, "DATA", ""), "dd/MM/yy")
                        Celula.Style.Add("text-align", "center")
                        Linha.Cells.Add(Celula)

                        Celula = New System.Web.UI.WebControls.TableCell
                        Celula.Text = Server.HtmlEncode(gFunMostra(odbcRD, "Codigo", ""))
                        Celula.Style.Add("text-align", "center")
                        Linha.Cells.Add(Celula)

                        Celula = New System.Web.UI.WebControls.TableCell
                        Celula.Text = Server.HtmlEncode(gFunMostra(odbcRD, "NOME_CLIEN", ""))
                        'GAMBIARRA
                        If llComVista = 0 Then
                            Celula.ColumnSpan = 6
                        Else
                            Celula.ColumnSpan = 5
                        End If
                        Celula.Style.Add("text-align", "left")
                        Linha.Cells.Add(Celula)

                        Tabela.Rows.Add(Linha)

                        ' The comanda totals start from zero at each new comanda heading.
                        lcTotVistaComn = 0
                        lcTotPrazoComn = 0
                        lcTotPenduraComn = 0
                        lcTotTaxaComn = 0
                    End If

                    ' Consumes rows while salon, assistant and comanda all still match. On a key
                    ' change it exits, leaving the reader on the first row of the next comanda,
                    ' which the outer loop then handles without another Read.
                    Do Until lbEOF
                        If liSalao <> gFunMostra(odbcRD, "SALAO", "") Or liFuncio <> gFunMostra(odbcRD, "CodFunc", "") Or Comanda <> gFunMostra(odbcRD, "Codigo", "") Then
                            Exit Do
                        End If

                        ' Each row's amounts are added to both the assistant and the comanda
                        ' totals, so the two always grow together within a comanda.
                        If llComVista = 0 Then

                            ' Zero mode: vista gets the cash commission, prazo gets card plus
                            ' cheque commission, pendura gets VlrCaixaCom, and the fee total gets
                            ' credit plus debit fees.
                            lcTotVistaProf = lcTotVistaProf + gFunMostra(odbcRD, "VlrVistaCom", 0)
                            lcTotPrazoProf = lcTotPrazoProf + gFunMostra(odbcRD, "VlrCartaoCom", 0) + gFunMostra(odbcRD, "VlrChequeCom", 0)
                            lcTotPenduraProf = lcTotPenduraProf + gFunMostra(odbcRD, "VlrCaixaCom", 0)
                            lcTotTaxaProf = lcTotTaxaProf + gFunMostra(odbcRD, "TxaCartao", 0) + gFunMostra(odbcRD, "TxaDebito", 0)

                            lcTotVistaComn = lcTotVistaComn + gFunMostra(odbcRD, "VlrVistaCom", 0)
                            lcTotPrazoComn = lcTotPrazoComn + gFunMostra(odbcRD, "VlrCartaoCom", 0) + gFunMostra(odbcRD, "VlrChequeCom", 0)
                            lcTotPenduraComn = lcTotPenduraComn + gFunMostra(odbcRD, "VlrCaixaCom", 0)
                            lcTotTaxaComn = lcTotTaxaComn + gFunMostra(odbcRD, "TxaCartao", 0) + gFunMostra(odbcRD, "TxaDebito", 0)
                        Else
                            ' Other mode: the Vista totals take the amount VlrVista and the Prazo
                            ' totals take the commission VlrVistaCom. For example, lines with
                            ' 95/9.5 and 50/5 give a Fatura total of 145 and a Comissão total of
                            ' 14.5.
                            lcTotVistaProf = lcTotVistaProf + gFunMostra(odbcRD, "VlrVista", 0)
                            lcTotPrazoProf = lcTotPrazoProf + gFunMostra(odbcRD, "VlrVistaCom", 0)

                            lcTotVistaComn = lcTotVistaComn + gFunMostra(odbcRD, "VlrVista", 0)
                            lcTotPrazoComn = lcTotPrazoComn + gFunMostra(odbcRD, "VlrVistaCom", 0)
                        End If

                        ' Detail row for one service line. llqtd counts these rows across the
                        ' whole report.
                        Linha = New System.Web.UI.WebControls.TableRow
                        Linha.Attributes.Add("class", "tdDetElradex")
                        llqtd = llqtd + 1

                        ' inserindo a COLUNA 1(VAZIA) 
                        Celula = New System.Web.UI.WebControls.TableCell
                        Linha.Cells.Add(Celula)

                        Celula = New System.Web.UI.WebControls.TableCell
                        ' The service code and description are HTML-encoded before being placed in
                        ' the cells.
                        Celula.Text = Server.HtmlEncode(gFunMostra(odbcRD, "SERV", ""))
                        Celula.Style.Add("text-align", "center")
                        Linha.Cells.Add(Celula)

                        Celula = New System.Web.UI.WebControls.TableCell
                        Celula.Text = Server.HtmlEncode(gFunMostra(odbcRD, "ESPECIFICA", ""))
                        Celula.Style.Add("text-align", "left")
                        Linha.Cells.Add(Celula)

                        'GAMBIARRA
                        If llComVista = 0 Then
                            Celula = New System.Web.UI.WebControls.TableCell
                            Celula.Text = Format(gFunMostra(odbcRD, "VlrVistaCom", 0), "#,##0.00")
                            Celula.Style.Add("text-align", "right")
                            Linha.Cells.Add(Celula)

                            Celula = New System.Web.UI.WebControls.TableCell
                            ' The Prazo cell shows card plus cheque commission, the same sum added
                            ' to lcTotPrazoProf and lcTotPrazoComn.
                            Celula.Text = Format(gFunMostra(odbcRD, "VlrCartaoCom", 0) + gFunMostra(odbcRD, "VlrChequeCom", 0), "#,##0.00")
                            Celula.Style.Add("text-align", "right")
                            Linha.Cells.Add(Celula)

                            Celula = New System.Web.UI.WebControls.TableCell
                            Celula.Text = Format(gFunMostra(odbcRD, "VlrCaixaCom", 0), "#,##0.00")
                            Celula.Style.Add("text-align", "right")
                            Linha.Cells.Add(Celula)

                            Celula = New System.Web.UI.WebControls.TableCell
                            ' Fees are shown with four decimals, while the money columns use group
                            ' separators and two decimals, per the current culture.
                            Celula.Text = Format(gFunMostra(odbcRD, "TxaCartao", 0) + gFunMostra(odbcRD, "TxaDebito", 0), "0.0000")
                            Celula.Style.Add("text-align", "right")
                            Linha.Cells.Add(Celula)
                        Else
                            ' With the Fatura switch on, the line shows its cash amount and PerCom
                            ' with two decimals. Otherwise two empty cells keep the Comissão
                            ' column in place.
                            If chkFlaFatura = "true" Then
                                Celula = New System.Web.UI.WebControls.TableCell
                                Celula.Text = Format(gFunMostra(odbcRD, "VlrVista", 0), "#,##0.00")
                                Celula.Style.Add("text-align", "right")
                                Linha.Cells.Add(Celula)
                                Celula = New System.Web.UI.WebControls.TableCell
                                Celula.Text = Format(gFunMostra(odbcRD, "PerCom", 0), "0.00")
                                Celula.Style.Add("text-align", "right")
                                Linha.Cells.Add(Celula)
                            Else
                                ' inserindo a COLUNA 2(VAZIA) 
                                Celula = New System.Web.UI.WebControls.TableCell
                                Celula.Style.Add("text-align", "right")
                                Linha.Cells.Add(Celula)
                                ' inserindo a COLUNA 3(VAZIA) 
                                Celula = New System.Web.UI.WebControls.TableCell
                                Celula.Style.Add("text-align", "right")
                                Linha.Cells.Add(Celula)
                            End If

                            Celula = New System.Web.UI.WebControls.TableCell
                            Celula.Text = Format(gFunMostra(odbcRD, "VlrVistaCom", 0), "#,##0.00")
                            Celula.Style.Add("text-align", "right")
                            Linha.Cells.Add(Celula)

                        End If

                        Tabela.Rows.Add(Linha)

                        ' Advances the reader. Reaching the end sets lbEOF, which ends both the
                        ' inner and the outer loop.
                        If odbcRD.Read Then
                            lbEOF = False
                        Else
                            lbEOF = True
                        End If
                    Loop

                    ' Every comanda, including the last one in the reader, gets its total row here
                    ' once its lines are consumed.
                    Linha = New System.Web.UI.WebControls.TableRow
                    Linha.Attributes.Add("class", "tdTotElradex")

                    ' inserindo a COLUNA 1(VAZIA) 
                    Celula = New System.Web.UI.WebControls.TableCell
                    Linha.Cells.Add(Celula)

                    ' inserindo a COLUNA 2(VAZIA) 
                    Celula = New System.Web.UI.WebControls.TableCell
                    Linha.Cells.Add(Celula)

                    Celula = New System.Web.UI.WebControls.TableCell
                    Celula.Text = "TOTAL COMANDA"
                    Celula.Style.Add("text-align", "left")
                    Linha.Cells.Add(Celula)
                    'GAMBIARRA
                    If llComVista = 0 Then
                        Celula = New System.Web.UI.WebControls.TableCell
                        Celula.Text = Format(lcTotVistaComn, "#,##0.00")
                        Celula.Style.Add("text-align", "right")
                        Linha.Cells.Add(Celula)

                        Celula = New System.Web.UI.WebControls.TableCell
                        Celula.Text = Format(lcTotPrazoComn, "#,##0.00")
                        Celula.Style.Add("text-align", "right")
                        Linha.Cells.Add(Celula)

                        Celula = New System.Web.UI.WebControls.TableCell
                        Celula.Text = Format(lcTotPenduraComn, "#,##0.00")
                        Celula.Style.Add("text-align", "right")
                        Linha.Cells.Add(Celula)

                        Celula = New System.Web.UI.WebControls.TableCell
                        Celula.Text = Format(lcTotTaxaComn, "0.0000")
                        Celula.Style.Add("text-align", "right")
                        Linha.Cells.Add(Celula)

                    Else
                        If chkFlaFatura = "true" Then
                            Celula = New System.Web.UI.WebControls.TableCell
                            Celula.Text = Format(lcTotVistaComn, "#,##0.00")
                            Celula.Style.Add("text-align", "right")
                            Linha.Cells.Add(Celula)
                            Celula = New System.Web.UI.WebControls.TableCell
                            Linha.Cells.Add(Celula)
                        Else
                            Celula = New System.Web.UI.WebControls.TableCell
                            Linha.Cells.Add(Celula)
                            Celula = New System.Web.UI.WebControls.TableCell
                            Linha.Cells.Add(Celula)
                        End If
                        Celula = New System.Web.UI.WebControls.TableCell
                        Celula.Text = Format(lcTotPrazoComn, "#,##0.00")
                        Celula.Style.Add("text-align", "right")
                        Linha.Cells.Add(Celula)

                    End If

                    Tabela.Rows.Add(Linha)
                Loop


                ' The reader is closed before COMMIT is sent on the same connection.
                odbcRD.Close()

            End If
            ' Ends the transaction begun before CriaComissaoAju. It is reached whether or not the
            ' query returned rows.
            gSubExecutaSQL(oDB, "COMMIT TRANSACTION")

            ' The loop writes a group total only when the next group begins, so the last group's
            ' total is written here. With no rows, it lands in the initial table.
            Linha = New System.Web.UI.WebControls.TableRow
            Linha.Attributes.Add("class", "tdTotProf")

            ' inserindo a COLUNA 1(VAZIA) 
            Celula = New System.Web.UI.WebControls.TableCell
            Linha.Cells.Add(Celula)

            ' inserindo a COLUNA 2(VAZIA) 
            Celula = New System.Web.UI.WebControls.TableCell
            Linha.Cells.Add(Celula)

            Celula = New System.Web.UI.WebControls.TableCell
            ' llContador still holds the comanda count of the last group, or 0 when no row was
            ' read.
            Celula.Text = "TOTAL PROFISSIONAL (" & Trim(llContador) & ")"
            Celula.Style.Add("text-align", "left")
            Linha.Cells.Add(Celula)

            ' The cells follow the same mode-dependent layout as the group total row inside the
            ' loop.
            If llComVista = 0 Then

                Celula = New System.Web.UI.WebControls.TableCell
                Celula.Text = Format(lcTotVistaProf, "#,##0.00")
                Celula.Style.Add("text-align", "right")
                Linha.Cells.Add(Celula)

                Celula = New System.Web.UI.WebControls.TableCell
                Celula.Text = Format(lcTotPrazoProf, "#,##0.00")
                Celula.Style.Add("text-align", "right")
                Linha.Cells.Add(Celula)

                Celula = New System.Web.UI.WebControls.TableCell
                Celula.Text = Format(lcTotPenduraProf, "#,##0.00")
                Celula.Style.Add("text-align", "right")
                Linha.Cells.Add(Celula)

                Celula = New System.Web.UI.WebControls.TableCell
                Celula.Text = Format(lcTotTaxaProf, "0.0000")
                Celula.Style.Add("text-align", "right")
                Linha.Cells.Add(Celula)

            Else
                If chkFlaFatura = "true" Then
                    Celula = New System.Web.UI.WebControls.TableCell
                    Celula.Text = Format(lcTotVistaProf, "#,##0.00")
                    Celula.Style.Add("text-align", "right")
                    Linha.Cells.Add(Celula)
                    Celula = New System.Web.UI.WebControls.TableCell
                    Linha.Cells.Add(Celula)
                Else
                    Celula = New System.Web.UI.WebControls.TableCell
                    Linha.Cells.Add(Celula)
                    Celula = New System.Web.UI.WebControls.TableCell
                    Linha.Cells.Add(Celula)
                End If
                Celula = New System.Web.UI.WebControls.TableCell
                Celula.Text = Format(lcTotPrazoProf, "#,##0.00")
                Celula.Style.Add("text-align", "right")
                Linha.Cells.Add(Celula)

            End If

            Tabela.Rows.Add(Linha)

            ' Attaches the last open table and its DIV, which the loop leaves unattached.
            LinhaTab.Controls.Add(Tabela)
            Content_scroll.Controls.Add(LinhaTab)

            ' PnlContent2 is shown only after the whole report has been built. An exception skips
            ' this line, while Finally still runs.
            PnlContent2.Visible = True
            Finally
                ' Runs on every exit from Try, including exceptions, releasing the reader (if one
                ' was opened) and the connection.
                If odbcRD IsNot Nothing Then odbcRD.Close()
                oDB.Close()
                oDB.Dispose()
            End Try
        Else
            ' Reached only when the connection could not be opened. The message shown is whatever
            ' gsErro holds.
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If
    End Sub

#End Region

End Class
