' Builds a printable credit-card report for a date range and shows it in a frame once the user's
' session is valid. Page_Load checks the session and calls mSubCarregaTela only on postbacks.
' mSubCarregaTela opens a connection with the session credentials and passes it to
' gSubImprimeComiss. gSubImprimeComiss queries card movements, groups consecutive rows by day,
' card code and instalment count, and appends one page-break DIV per group to Content_scroll. Each
' DIV holds a table with a header row, a title row, one row per client and a totals row.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class frmListaCartao_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' A missing session value also compares equal to "" under VB's loose string comparison, so
        ' it takes this branch too.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            ' The page runs inside a frame, so the error page is loaded into the parent document
            ' by client script. Exit Sub stops the report from being built.
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If

        ' The report is built only on postbacks. Timer1 is enabled on the first request and
        ' disabled on every postback.
        If IsPostBack Then
            mSubCarregaTela()
        End If

        Timer1.Enabled = Not IsPostBack
    End Sub

    ''' <summary>
    ''' Closes the connection in Finally even if building the report throws. If the database cannot
    ''' be opened, the error panel shows gsErro instead.
    ''' </summary>
    Private Sub mSubCarregaTela()
        Dim dbApp As New SqlClient.SqlConnection

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), dbApp) = True Then
            Try
                gSubImprimeComiss(dbApp)

                PnlContent2.Visible = True
            Finally
                dbApp.Close()
            End Try
        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If
    End Sub

    ''' <summary>
    ''' Writes the period title into header_print, then renders one table per group of rows. The
    ''' date range comes from the query string in dd/MM/yyyy form.
    ''' </summary>
    Public Sub gSubImprimeComiss(vDbSys As SqlClient.SqlConnection)
        Dim dbDados As SqlClient.SqlDataReader = Nothing
        Dim sCommand As String
        Dim sCodCart As Integer

        Dim Dtmovimento As String

        Dim tblResult As Web.UI.WebControls.Table
        Dim tblRowAux As Web.UI.WebControls.TableRow

        Dim tblCellAux As Web.UI.WebControls.TableCell
        Dim tblHeadAux As Web.UI.WebControls.TableRow
        Dim tblHeadCellAux As Web.UI.WebControls.TableCell

        Dim HtmlDivAux As HtmlControls.HtmlGenericControl
        Dim DataDe As String, DataAte As String, DescPeriodo As String
        Dim idxLine As Integer = 0, sQtdPrest As Integer

        Dim tblRowAux2 As Web.UI.WebControls.TableRow
        Dim lngLine As Integer, nTaxa As Decimal

        Dim rTotQtd As Decimal = 0, rTotPrc As Decimal = 0, rTotLiq As Decimal = 0

        DataDe = Request.QueryString("DataDe")
        DataAte = Request.QueryString("DataAte")
        DescPeriodo = ""

        HtmlDivAux = New HtmlControls.HtmlGenericControl("DIV")

        tblResult = New Web.UI.WebControls.Table

        tblRowAux = New Web.UI.WebControls.TableRow

        tblCellAux = New Web.UI.WebControls.TableCell

        DescPeriodo = "Relação de C.Crédito: " & "Período de " & DataDe & " até " & DataAte

        header_print.InnerText = DescPeriodo

        ' Reorders dd/MM/yyyy into yyyyMMdd (characters 7-10, then 4-5, then 1-2). This lets the
        ' string comparisons in the WHERE clause follow calendar order. Shorter input yields
        ' shorter or empty pieces.
        DataDe = Mid(DataDe, 7, 4) & Mid(DataDe, 4, 2) & Mid(DataDe, 1, 2)
        DataAte = Mid(DataAte, 7, 4) & Mid(DataAte, 4, 2) & Mid(DataAte, 1, 2)

        sCommand = ""
        sCommand = sCommand & "SELECT "
        sCommand = sCommand & "   HIMVCART.DATA, "
        sCommand = sCommand & "   TabCartao.CodCart, "
        sCommand = sCommand & "   TabCartao.DesCart, "
        sCommand = sCommand & "   HIMVCART.QtdPrest, "
        sCommand = sCommand & "   HIMVCORP.COD_CLI, "
        sCommand = sCommand & "   HIMVCORP.NOME_CLIEN, "
        sCommand = sCommand & "   HIMVCART.VlrPagCard AS VlrPagCard , "
        sCommand = sCommand & "   TabCartao.TaxaAdm "
        sCommand = sCommand & "FROM "
        sCommand = sCommand & "   HIMVCART "
        sCommand = sCommand & "   LEFT JOIN TabCartao "
        sCommand = sCommand & "      ON TabCartao.CodCart = HIMVCART.CodOpeCard "
        sCommand = sCommand & "   LEFT JOIN HIMVCORP "
        sCommand = sCommand & "      ON HIMVCORP.SALAO = HIMVCART.SALAO AND "
        sCommand = sCommand & "         HIMVCORP.CODIGO = HIMVCART.CODIGO "
        sCommand = sCommand & "WHERE "
        sCommand = sCommand & "   HIMVCART.SALAO = '" & gSalaoCorr & "' AND  "
        sCommand = sCommand & "   HIMVCART.DATA >= '" & Replace(DataDe, "'", "''") & "' AND "
        sCommand = sCommand & "   HIMVCART.DATA <= '" & Replace(DataAte, "'", "''") & "' AND "
        sCommand = sCommand & "   HIMVCART.FlaTipo = 0 "
        ' This ordering keeps rows with the same day, card and instalment count next to each
        ' other. The grouping loops below depend on that.
        sCommand = sCommand & "ORDER BY "
        sCommand = sCommand & "   HIMVCART.SALAO, "
        sCommand = sCommand & "   HIMVCART.DATA, "
        sCommand = sCommand & "   TabCartao.CodCart, "
        sCommand = sCommand & "   HIMVCART.QtdPrest"

        lngLine = 0

        If gSubOpenDynaset(vDbSys, sCommand, dbDados) = True Then
            Try
            ' eof tracks whether the reader is positioned on a row. Both loops share it, so the
            ' inner loop's last Read decides whether the outer loop goes on.
            Dim eof As Boolean = True
            eof = (Not dbDados.Read())

            While Not (eof)

                ' The group key is taken from the first row of the group. The date is formatted to
                ' the day so that any time part does not split a group.
                Dtmovimento = Format(gFunMostra(dbDados, "DATA", ""), "yyyyMMdd")
                sCodCart = gFunMostra(dbDados, "CodCart", 0)
                sQtdPrest = gFunMostra(dbDados, "QtdPrest", 0)

                ' Each group gets a fresh DIV and table with the CSS class PageBreak, so each
                ' group can print on its own page.
                HtmlDivAux = New HtmlControls.HtmlGenericControl("DIV")
                HtmlDivAux.Attributes.Add("class", "PageBreak")

                tblResult = New Web.UI.WebControls.Table
                tblResult.CssClass = "tblDetalhe"
                tblResult.CellPadding = 0
                tblResult.CellSpacing = 0
                tblResult.Width = Web.UI.WebControls.Unit.Percentage(100)
                tblResult.BorderWidth = Web.UI.WebControls.Unit.Pixel(0)
                tblResult.HorizontalAlign = HorizontalAlign.Center

                'Cabecalho da tabela
                tblHeadAux = New Web.UI.WebControls.TableRow
                tblHeadAux.TableSection = TableRowSection.TableHeader

                tblHeadCellAux = New Web.UI.WebControls.TableCell
                tblHeadCellAux.Attributes.Add("class", "tblDetCab tbCenter")
                ' Trim turns the number into the text "360", giving the style value "360px".
                tblHeadCellAux.Style.Add("width", Trim(360) & "px")
                tblHeadCellAux.Text = "Cliente"
                tblHeadAux.Cells.Add(tblHeadCellAux)

                tblHeadCellAux = New Web.UI.WebControls.TableCell
                tblHeadCellAux.Attributes.Add("class", "tblDetCab tbCenter")
                tblHeadCellAux.Style.Add("width", Trim(96) & "px")
                tblHeadCellAux.Text = "Valor Cartão"
                tblHeadAux.Cells.Add(tblHeadCellAux)

                tblHeadCellAux = New Web.UI.WebControls.TableCell
                tblHeadCellAux.Attributes.Add("class", "tblDetCab tbCenter")
                tblHeadCellAux.Style.Add("width", Trim(96) & "px")
                tblHeadCellAux.Text = "Tx.Cartão"
                tblHeadAux.Cells.Add(tblHeadCellAux)

                tblHeadCellAux = New Web.UI.WebControls.TableCell
                tblHeadCellAux.Attributes.Add("class", "tblDetCab tbCenter")
                tblHeadCellAux.Style.Add("width", Trim(96) & "px")
                tblHeadCellAux.Text = "Valor Total"
                tblHeadAux.Cells.Add(tblHeadCellAux)

                tblResult.Rows.Add(tblHeadAux)

                tblRowAux = New Web.UI.WebControls.TableRow
                tblRowAux.Attributes.Add("class", "tdHeadProf")

                tblCellAux = New Web.UI.WebControls.TableCell
                ' The title row spans all four columns and shows the card description, day and
                ' instalment count. It is read from the group's first row, which is still current
                ' here.
                tblCellAux.Text = Server.HtmlEncode(gFunMostra(dbDados, "DesCart", "") + "(" + Format(gFunMostra(dbDados, "DATA", ""), "dd/MM/yyyy") + ") Parcelas: " + Format(gFunMostra(dbDados, "QtdPrest", 0), "0") + " X")
                tblCellAux.ColumnSpan = 4
                tblCellAux.Style.Add("text-align", "left")
                tblRowAux.Cells.Add(tblCellAux)

                tblResult.Rows.Add(tblRowAux)

                ' Counters and totals are reset per group. Because lngLine is reset too, each
                ' group's first detail row gets tipo 1.
                idxLine = 0
                rTotQtd = 0
                rTotPrc = 0
                rTotLiq = 0
                lngLine = 0

                While Not (eof)
                    ' A key change ends the group without calling Read. The outer loop then starts
                    ' the next group on this same row, so no row is skipped.
                    If ((Dtmovimento <> Format(gFunMostra(dbDados, "DATA", ""), "yyyyMMdd")) Or (sCodCart <> gFunMostra(dbDados, "CodCart", 0)) Or (sQtdPrest <> gFunMostra(dbDados, "QtdPrest", 0))) Then
                        Exit While
                    End If

                    idxLine = idxLine + 1

                    ' The fee is the card value times TaxaAdm percent, rounded to two places. For
                    ' example, 150.00 at 3.5 gives 5.25, and the net is 144.75. Math.Round
                    ' defaults to banker's rounding, so a midpoint like 0.125 gives 0.12.
                    nTaxa = Math.Round(((gFunMostra(dbDados, "VlrPagCard", 0) * gFunMostra(dbDados, "TaxaAdm", 0)) / 100), 2)

                    ' The totals add the already-rounded fee. The totals row therefore equals the
                    ' sum of the fee cells shown above it.
                    rTotQtd = rTotQtd + gFunMostra(dbDados, "VlrPagCard", 0)
                    rTotPrc = rTotPrc + nTaxa
                    rTotLiq = rTotLiq + gFunMostra(dbDados, "VlrPagCard", 0) - nTaxa

                    tblRowAux2 = New Web.UI.WebControls.TableRow
                    tblRowAux2.Attributes.Add("class", "tdDetTd")

                    ' Rows alternate tipo 1 and tipo 2 for zebra styling, starting from 1 in each
                    ' group.
                    If (lngLine Mod 2 = 0) Then
                        tblRowAux2.Attributes.Add("tipo", "1")
                    Else
                        tblRowAux2.Attributes.Add("tipo", "2")
                    End If

                    lngLine = lngLine + 1

                    tblCellAux = New Web.UI.WebControls.TableCell
                    tblCellAux.Text = Server.HtmlEncode(gFunMostra(dbDados, "NOME_CLIEN", ""))
                    tblCellAux.Style.Add("text-align", "left")
                    tblRowAux2.Cells.Add(tblCellAux)

                    tblCellAux = New Web.UI.WebControls.TableCell
                    ' The format "#,##0.00" always shows two decimals with group separators
                    ' (1234.5 gives 1,234.50). The separators depend on the current culture.
                    tblCellAux.Text = Format(gFunMostra(dbDados, "VlrPagCard", 0), "#,##0.00")
                    tblCellAux.Style.Add("text-align", "right")
                    tblRowAux2.Cells.Add(tblCellAux)

                    tblCellAux = New Web.UI.WebControls.TableCell
                    tblCellAux.Text = Format(nTaxa, "#,##0.00")
                    tblCellAux.Style.Add("text-align", "right")
                    tblRowAux2.Cells.Add(tblCellAux)

                    tblCellAux = New Web.UI.WebControls.TableCell
                    tblCellAux.Text = Format(gFunMostra(dbDados, "VlrPagCard", 0) - nTaxa, "#,##0.00")
                    tblCellAux.Style.Add("text-align", "right")
                    tblRowAux2.Cells.Add(tblCellAux)

                    tblResult.Rows.Add(tblRowAux2)

                    ' Advancing the reader here feeds both loops. When the rows run out, eof ends
                    ' the inner loop and then the outer one.
                    If (dbDados.Read() = False) Then
                        eof = True
                    Else
                        eof = False
                    End If
                End While

                tblRowAux = New Web.UI.WebControls.TableRow

                tblRowAux.Attributes.Add("class", "tdTotProf")

                tblCellAux = New Web.UI.WebControls.TableCell
                ' The totals row label carries the group's row count, for example "Total (3)".
                tblCellAux.Text = "Total " & "(" & Trim(idxLine) & ")"
                tblCellAux.Style.Add("text-align", "left")
                tblRowAux.Cells.Add(tblCellAux)

                tblCellAux = New Web.UI.WebControls.TableCell
                tblCellAux.Text = Format(rTotQtd, "#,##0.00")
                tblCellAux.Style.Add("text-align", "right")
                tblRowAux.Cells.Add(tblCellAux)

                tblCellAux = New Web.UI.WebControls.TableCell
                tblCellAux.Text = Format(rTotPrc, "#,##0.00")
                tblCellAux.Style.Add("text-align", "right")
                tblRowAux.Cells.Add(tblCellAux)

                tblCellAux = New Web.UI.WebControls.TableCell
                tblCellAux.Text = Format(rTotLiq, "#,##0.00")
                tblCellAux.Style.Add("text-align", "right")
                tblRowAux.Cells.Add(tblCellAux)

                tblResult.Rows.Add(tblRowAux)

                ' If the query returns no rows, no DIV is added and Content_scroll stays empty.
                HtmlDivAux.Controls.Add(tblResult)

                Content_scroll.Controls.Add(HtmlDivAux)
            End While
            Finally
                ' Closes the reader whether or not building the tables completed.
                dbDados.Close()
            End Try
        End If
    End Sub

End Class
