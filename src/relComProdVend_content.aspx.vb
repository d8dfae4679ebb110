' Builds a printable report of products sold in a period, grouped by salon and seller, for a user
' with a valid session. Page_Load sends users without a session user ID to the error page. On
' postbacks it calls mSubCarregaTela, which opens a connection with the session credentials,
' passes it to gSubImprimeSaiProd and closes it afterwards. gSubImprimeSaiProd reads the period
' and seller filter from the query string and runs one ordered query. It walks the reader once,
' adding one DIV per salon/seller group to Content_scroll, each holding its own table, seller row,
' item rows and subtotal row.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class frmComProdVend_content
    Inherits System.Web.UI.Page

    '************************************************************************************************************
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' An empty session user ID means the session expired or the user never logged in. The
        ' message and return URL are left in Session for the error page, and the redirect runs as
        ' client script on the parent document, so the navigation happens outside this page's own
        ' frame.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If

        '--------------------------------------------------------------------------------------------------------
        If IsPostBack = True Then
            'Chama as funções para geração do ítem fixo da tela
            Call mSubCarregaTela()
        End If

        ' Timer1 is enabled only on the first, non-postback request, and the report is built only
        ' on postback. The first response therefore carries no report rows, and each postback
        ' builds the report and switches Timer1 off.
        Timer1.Enabled = (IsPostBack = False)


    End Sub

    '************************************************************************************************************
    Private Sub mSubCarregaTela()
        '************************************************************************************************************
        '* Procedimento.: mSubCarregaTela()
        '* Objetivo.....: Carrega controles fixos na tela
        '************************************************************************************************************

        Dim sSqlWrk As String
        ' The connection object is created unopened and handed to gSubAbreDatabase, which opens it
        ' with the credentials kept in Session.
        Dim vDbSys As New SqlConnection

        '--------------------------------------------------------------------------------------------------------
        If Not gSubAbreDatabase(Session("UserDB"), Session("Password"), vDbSys) Then
            ' When opening fails, the error panel shows gsErro and no report is built. The
            ' Try/Finally below is never reached in that case.
            pnlErro.Visible = True
            lblErro.Text = gsErro
            Exit Sub
        End If

        '-----------------------------------------------------------------------------------------------------------
        Dim sFrnCodWrk As String = ""
        Dim aReadFrnWrk As SqlDataReader = Nothing


        ' The Finally closes the connection even when report generation throws. PnlContent2
        ' becomes visible only if gSubImprimeSaiProd returns normally.
        Try
            Call gSubImprimeSaiProd(vDbSys)

            '------------------------------------------------------------------------------------------------------------
            '-- Exibe espaço do Informe 
            '------------------------------------------------------------------------------------------------------------
            PnlContent2.Visible = True

        Finally
            vDbSys.Close()
            vDbSys = Nothing
        End Try


    End Sub


    '************************************************************************************************************
    Public Sub gSubImprimeSaiProd(ByVal vDbSys As SqlConnection)
        '************************************************************************************************************
        '* Procedimento.: gSubImprimeSaiProd()
        '* Objetivo.....: Imprime produtos vendidos
        '************************************************************************************************************
        Dim sSalao As String
        Dim sComanda As String
        Dim sFunVen As String
        Dim sSqlWrk As String
        Dim aReadWrk As SqlDataReader = Nothing
        Dim aTable As Table
        Dim aCellSal0 As TableCell
        Dim sOrdem As String
        Dim sMsgWrk As String
        Dim sDtDe As String
        Dim sDtAte As String
        Dim sCodFun As String
        Dim iCount As Integer
        Dim aDivFater As HtmlGenericControl
        Dim sSql As String
        Dim aRowWrt As TableRow
        Dim sFirst As Integer
        Dim sTitulo_Print As String
        Dim iCont As Integer
        Dim dVlrTotal As Decimal
        Dim dVlrTotalGeral As Decimal

        dVlrTotalGeral = 0
        dVlrTotal = 0
        iCont = 0
        ' The Mid positions below assume DataDe and DataAte arrive as day/month/year text with a
        ' two-digit day and month and a four-digit year. In cboProfiss, the seller code "000"
        ' means no seller filter.
        sDtDe = Request.QueryString("DataDe")
        sDtAte = Request.QueryString("DataAte")
        sCodFun = Request.QueryString("cboProfiss")
        sTitulo_Print = ""

        '------------------------------------------------------------------------------------------------------------
        '-- Define Objetos
        '------------------------------------------------------------------------------------------------------------
        aDivFater = New HtmlGenericControl("DIV")
        aTable = New Table
        aRowWrt = New TableRow
        aCellSal0 = New TableCell

        ' The printed heading shows the dates exactly as received, before they are reordered
        ' below.
        sTitulo_Print = "Venda de Produtos: Período de " & sDtDe & " até " & sDtAte
        header_print.InnerText = sTitulo_Print

        ' Reorders the date to yearmonthday so the string comparison in the WHERE clause follows
        ' calendar order. Characters 7-10 give the year, 4-5 the month and 1-2 the day, so
        ' DD/MM/YYYY becomes YYYYMMDD. Shorter input gives a shorter or empty string instead of an
        ' error.
        sDtDe = Mid(sDtDe, 7, 4) & Mid(sDtDe, 4, 2) & Mid(sDtDe, 1, 2)
        sDtAte = Mid(sDtAte, 7, 4) & Mid(sDtAte, 4, 2) & Mid(sDtAte, 1, 2)

        '------------------------------------------------------------------------------------------------------------
        '-- Recupera comandas de produtos vendidos
        '------------------------------------------------------------------------------------------------------------
        sSql = ""
        ' Each result row is one sold item from StMovItemDpi, joined to its sale header in
        ' HIMVCORP, the seller's name, the customer and the product description.
        sSql = sSql & "SELECT  "
        sSql = sSql & "   HIMVCORP.SALAO, "
        sSql = sSql & "   HIMVCORP.CODIGO, "
        sSql = sSql & "   HIMVCORP.DATA, "
        sSql = sSql & "   CASE  "
        ' VlrDesc is the discount per unit: the list price minus the average price actually
        ' charged. With VlrUnit 10, Qtde 4 and VlrTotal 36 it is 10 - 36/4 = 1. A null or zero
        ' quantity gives 0 and avoids dividing by zero.
        sSql = sSql & "      WHEN COALESCE(StMovItemDpi.QTDE,0) = 0 THEN 0  "
        sSql = sSql & "      ELSE COALESCE(StMovItemDpi.VlrUnit,0) - ( COALESCE(StMovItemDpi.VlrTotal,0) / COALESCE(StMovItemDpi.QTDE,0) )   "
        sSql = sSql & "   END AS VlrDesc, "
        sSql = sSql & "   HIMVCORP.CodFunVen, "
        sSql = sSql & "   HICdFunc.NOME AS NomFunc, "
        sSql = sSql & "   StCliente.NomCli, "
        sSql = sSql & "   StMovItemDpi.CodMat AS CodPrd, "
        sSql = sSql & "   StCadPro.CodInt AS CodInt, "
        sSql = sSql & "   StCadPro.Descricao AS Descricao, "
        sSql = sSql & "   COALESCE(StMovItemDpi.Qtde,0) * COALESCE(StMovItemDpi.VlrUnit,0) AS VlrSemDesc, "
        sSql = sSql & "   StMovItemDpi.Qtde, "
        sSql = sSql & "   StMovItemDpi.VlrUnit, "
        sSql = sSql & "   StMovItemDpi.VlrTotal "
        sSql = sSql & "FROM "
        sSql = sSql & "   StMovItemDpi "
        sSql = sSql & "   LEFT JOIN HIMVCORP "
        ' An item matches a header only for movement type VEND and SeqEmp 1. The store code must
        ' equal the salon number plus 100 (salon 3 maps to CodLoj 103), and the movement number
        ' must equal the header code converted to int.
        sSql = sSql & "     ON StMovItemDpi.TipMov  = 'VEND'  AND  "
        sSql = sSql & "        StMovItemDpi.SeqEmp  = 1 AND  "
        sSql = sSql & "        StMovItemDpi.CodLoj  = 100 + CONVERT(int, HIMVCORP.SALAO)  AND  "
        sSql = sSql & "        StMovItemDpi.CodMov = CONVERT(int, HIMVCORP.CODIGO ) "
        sSql = sSql & "   LEFT JOIN HICdFunc "
        sSql = sSql & "     ON HICdFunc.Salao  = HIMVCORP.SALAO AND HICdFunc.Codigo = HIMVCORP.CodFunVen  "
        sSql = sSql & "   LEFT JOIN StCliente "
        sSql = sSql & "     ON StCliente.CodCli = HIMVCORP.COD_CLI "
        sSql = sSql & "   LEFT JOIN StCadPro "
        sSql = sSql & "     ON StCadPro.CodPrd = StMovItemDpi.CodMat "
        sSql = sSql & "WHERE  "
        ' Seller code "000" skips the seller filter and lists every seller. Any other code is
        ' embedded with its single quotes doubled, as are both dates below.
        If sCodFun <> "000" Then
            sSql = sSql & "      HIMVCORP.CodFunVen = '" & Replace(sCodFun, "'", "''") & "' AND "
        End If
        ' Because this condition tests HIMVCORP.DATA, items with no matching header have NULL
        ' there and are dropped. The LEFT JOIN to HIMVCORP therefore behaves like an inner join.
        sSql = sSql & "      HIMVCORP.DATA >= '" & Replace(sDtDe, "'", "''") & "'  AND "
        sSql = sSql & "      HIMVCORP.DATA <= '" & Replace(sDtAte, "'", "''") & "' "
        ' The grouping loop depends on this ordering. Rows of the same salon and seller must be
        ' contiguous, otherwise one seller would be printed as several separate tables.
        sSql = sSql & "ORDER BY   "
        sSql = sSql & "   HIMVCORP.SALAO, "
        sSql = sSql & "   HIMVCORP.CodFunVen, "
        sSql = sSql & "   HIMVCORP.CODIGO "

        iCount = 0

        ' When the query cannot be opened, nothing is added to Content_scroll and no error is
        ' shown from here.
        If gSubOpenDynaset(vDbSys, sSql, aReadWrk) Then

            Dim lEof As Boolean = True

            ' Priming read: lEof tells whether the reader sits on a row not yet processed. On an
            ' empty result it stays True and no table is emitted.
            If aReadWrk.Read() Then
                lEof = False
            Else
                lEof = True
            End If

            ' Outer loop: one iteration per salon/seller group, keyed by the salon and seller of
            ' the group's first row.
            Do While Not lEof

                sSalao = gFunMostra(aReadWrk, "SALAO", "")
                sFunVen = gFunMostra(aReadWrk, "CodFunVen", "")

                '------------------------------------------------------------------------------------------------------------
                '-- Trata quebra de página
                '------------------------------------------------------------------------------------------------------------
                aDivFater = New HtmlGenericControl("DIV")
                ' Each group gets a fresh DIV with class PageBreak, which wraps that group's
                ' table.
                aDivFater.Attributes.Add("class", "PageBreak")

                '------------------------------------------------------------------------------------------------------------
                '-- Aqui define grid
                '------------------------------------------------------------------------------------------------------------
                aTable = New Table
                aTable.CssClass = "tblDetalhe"
                aTable.CellPadding = 0
                aTable.CellSpacing = 0
                aTable.Width = Unit.Percentage(100)
                aTable.BorderWidth = Unit.Pixel(0)
                aTable.HorizontalAlign = HorizontalAlign.Center

                '------------------------------------------------------------------------------------------------------------
                '-- Cabeçalho
                '------------------------------------------------------------------------------------------------------------
                Dim aRowCab = New TableRow

                ' Marking the row as TableHeader places it in the table's header section rather
                ' than its body.
                aRowCab.TableSection = TableRowSection.TableHeader

                'Data
                Dim aCellCab1 = New TableCell

                aCellCab1.Attributes.Add("class", "tblDetCab tbCenter")
                ' The seven column widths add up to 924 pixels, while the table itself is set to
                ' 100% width.
                aCellCab1.Style.Add("width", Trim(96) & "px")
                aCellCab1.Text = "Data"

                aRowCab.Cells.Add(aCellCab1)

                'Cod Comanda
                aCellCab1 = New TableCell

                aCellCab1.Attributes.Add("class", "tblDetCab tbCenter")
                aCellCab1.Style.Add("width", Trim(84) & "px")
                aCellCab1.Text = "Comanda"

                aRowCab.Cells.Add(aCellCab1)

                'Produto
                aCellCab1 = New TableCell

                aCellCab1.Attributes.Add("class", "tblDetCab tbCenter")
                aCellCab1.Style.Add("width", Trim(360) & "px")
                aCellCab1.Text = "Produto"

                aRowCab.Cells.Add(aCellCab1)

                'Valor Unitário
                aCellCab1 = New TableCell

                aCellCab1.Attributes.Add("class", "tblDetCab tbCenter")
                aCellCab1.Style.Add("width", Trim(108) & "px")
                aCellCab1.Text = "Valor Unit"

                aRowCab.Cells.Add(aCellCab1)

                'Valor Desconto
                aCellCab1 = New TableCell

                aCellCab1.Attributes.Add("class", "tblDetCab tbCenter")
                aCellCab1.Style.Add("width", Trim(108) & "px")
                aCellCab1.Text = "Desconto"

                aRowCab.Cells.Add(aCellCab1)

                'Quantidade
                aCellCab1 = New TableCell

                aCellCab1.Attributes.Add("class", "tblDetCab tbCenter")
                aCellCab1.Style.Add("width", Trim(60) & "px")
                aCellCab1.Text = "Qtde"

                aRowCab.Cells.Add(aCellCab1)

                'Valor Total
                aCellCab1 = New TableCell

                aCellCab1.Attributes.Add("class", "tblDetCab tbCenter")
                aCellCab1.Style.Add("width", Trim(108) & "px")
                aCellCab1.Text = "Valor Total"

                aRowCab.Cells.Add(aCellCab1)

                aTable.Rows.Add(aRowCab)

                '------------------------------------------------------------------------------------------------------------
                '-- Nome do Profissional.
                '------------------------------------------------------------------------------------------------------------
                aRowWrt = New TableRow
                ' The seller row spans all seven columns. The seller code is passed as
                ' gFunMostra's third argument when reading NomFunc.
                aRowWrt.Attributes.Add("class", "tdHeadProf")

                aCellSal0 = New TableCell
                aCellSal0.Text = "Vendedor : " + gFunMostra(aReadWrk, "NomFunc", sFunVen)
                aCellSal0.ColumnSpan = 7
                aCellSal0.Style.Add("text-align", "left")

                aRowWrt.Cells.Add(aCellSal0)

                aTable.Rows.Add(aRowWrt)

                ' The subtotal and row counter restart for each group. iCount only drives the
                ' alternating row attribute.
                dVlrTotal = 0
                iCount = 0

                Do While Not lEof

                    ' Control break: the first row with a different salon or seller ends the inner
                    ' loop without being consumed. The outer loop then starts the next group from
                    ' that same row.
                    If ((sSalao <> gFunMostra(aReadWrk, "SALAO", "")) Or (sFunVen <> gFunMostra(aReadWrk, "CodFunVen", ""))) Then
                        Exit Do
                    End If

                    aRowWrt = New TableRow
                    aRowWrt.Attributes.Add("class", "tdDetTd")
                    ' Rows alternate tipo 1 and 2, starting with 1 for the first item of each
                    ' group.
                    If (iCount Mod 2 = 0) Then
                        aRowWrt.Attributes.Add("tipo", "1")
                    Else
                        aRowWrt.Attributes.Add("tipo", "2")
                    End If

                    iCount = iCount + 1

                    'Data
                    aCellSal0 = New TableCell
                    ' The sale date is shown as two-digit day, month and year.
                    aCellSal0.Text = Format(gFunMostra(aReadWrk, "DATA", ""), "dd/MM/yy")

                    aCellSal0.Style.Add("text-align", "left")

                    aRowWrt.Cells.Add(aCellSal0)

                    'Cod Comanda
                    aCellSal0 = New TableCell
                    aCellSal0.Text = gFunMostra(aReadWrk, "CODIGO", "")
                    aCellSal0.Style.Add("text-align", "left")
                    aRowWrt.Cells.Add(aCellSal0)

                    'Produto
                    aCellSal0 = New TableCell
                    ' The product cell shows the product code in parentheses immediately followed
                    ' by the description, with no space between them.
                    aCellSal0.Text = "(" + gFunMostra(aReadWrk, "CodPrd", "") + ")" + gFunMostra(aReadWrk, "DESCRICAO", "")
                    aCellSal0.Style.Add("text-align", "left")
                    aRowWrt.Cells.Add(aCellSal0)


                    'Valor Unitário.
                    aCellSal0 = New TableCell
                    aCellSal0.Text = Format(gFunMostra(aReadWrk, "VlrUnit", 0), "#,##0.00")
                    aCellSal0.Style.Add("text-align", "right")
                    aRowWrt.Cells.Add(aCellSal0)

                    'Valor Desconto.
                    aCellSal0 = New TableCell
                    ' This is the discount per unit from the query, not the discount on the whole
                    ' line.
                    aCellSal0.Text = Format(gFunMostra(aReadWrk, "VlrDesc", 0), "#,##0.00")
                    aCellSal0.Style.Add("text-align", "right")
                    aRowWrt.Cells.Add(aCellSal0)

                    'Quantidade.
                    aCellSal0 = New TableCell
                    ' Quantity is shown with exactly two decimals and no thousands separator.
                    aCellSal0.Text = Format(gFunMostra(aReadWrk, "Qtde", 0), "0.00")
                    aCellSal0.Style.Add("text-align", "right")
                    aRowWrt.Cells.Add(aCellSal0)

                    'Valor Total.
                    aCellSal0 = New TableCell
                    aCellSal0.Text = Format(gFunMostra(aReadWrk, "VlrTotal", 0), "#,##0.00")
                    aCellSal0.Style.Add("text-align", "right")
                    aRowWrt.Cells.Add(aCellSal0)

                    ' The subtotal adds the stored line total, so it already includes any
                    ' discount. Two lines of 36.00 and 12.50 give a subtotal of 48.50.
                    dVlrTotal = dVlrTotal + gFunMostra(aReadWrk, "VlrTotal", 0)

                    aTable.Rows.Add(aRowWrt)

                    ' Advancing the reader happens only here, inside the inner loop. Reaching the
                    ' end sets lEof, which ends the inner loop and then the outer one.
                    If aReadWrk.Read() Then
                        lEof = False
                    Else
                        lEof = True
                    End If

                Loop

                ' The subtotal row has seven cells to line up with the header: the label sits
                ' under Produto and the sum under Valor Total.
                aRowWrt = New TableRow
                aRowWrt.Attributes.Add("class", "tdTotProf")
                aCellSal0 = New TableCell
                aRowWrt.Cells.Add(aCellSal0)

                aCellSal0 = New TableCell
                aRowWrt.Cells.Add(aCellSal0)

                aCellSal0 = New TableCell
                aCellSal0.Text = "Total"
                aCellSal0.Style.Add("text-align", "left")
                aRowWrt.Cells.Add(aCellSal0)

                aCellSal0 = New TableCell
                aRowWrt.Cells.Add(aCellSal0)

                aCellSal0 = New TableCell
                aRowWrt.Cells.Add(aCellSal0)

                aCellSal0 = New TableCell
                aRowWrt.Cells.Add(aCellSal0)

                aCellSal0 = New TableCell
                aCellSal0.Text = Format(dVlrTotal, "#,##0.00")
                aCellSal0.Style.Add("text-align", "right")
                aRowWrt.Cells.Add(aCellSal0)

                aTable.Rows.Add(aRowWrt)

                ' Each finished group is appended to Content_scroll in query order, after the
                ' groups before it.
                aDivFater.Controls.Add(aTable)
                Content_scroll.Controls.Add(aDivFater)

            Loop

            ' The reader is closed after the last row has been consumed.
            aReadWrk.Close()

        End If

    End Sub


End Class
