' Builds a monthly cash-closing grid for one salon, with one column per day of the month named in
' the MesAno query string and a closing total column. The rows hold sales, payment and adjustment
' figures. Everything runs from Page_Load through mSubCarregaTela, which first adds every row and
' cell to sprDetalhe with IDs that join a row prefix to the two-digit day. It then runs SQL
' aggregates and writes each amount into the cell it finds again by that ID. A batch fills session
' temp tables that a second query joins, so both must run on the same open connection and in that
' order. Debit and credit card breakdowns come last, each with per-card rows built from one query
' and filled from another.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

''' <summary>
''' The page class has no fields of its own. All state lives in locals of mSubCarregaTela and in the
''' cells it adds to sprDetalhe, so the grid is rebuilt from the database on each load.
''' </summary>
Public Class frmFechaMes_content_exc
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on each Load event with no postback test, so the grid is rebuilt and requeried on every
    ''' request, postbacks included.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mSubCarregaTela()
    End Sub

    ''' <summary>
    ''' Works in five phases: build the fixed grid with its IDs, fill it from the temp-table query,
    ''' add a spacer row, then build and fill the debit card section, then the credit card section.
    ''' Each fill step looks cells up with FindControl, so it must run after the cells it targets
    ''' have been added to sprDetalhe.
    ''' </summary>
    Private Sub mSubCarregaTela()
        ' wstrSQL is rebuilt from empty before each query by appending fragments. Each fragment
        ' ends in a space so keywords and identifiers from consecutive lines do not run together.
        Dim wstrSQL As String

        Dim wdtInicio As Date
        Dim wdtFinal As Date

        Dim wstrMes As String = ""

        ' The month to show arrives only through the MesAno query-string value. The salon filter
        ' in every query comes from modSalao.gSalaoCorr instead.
        Dim wstrMesAno As String = Me.Request.QueryString("MesAno")

        ' Characters 1-2 are read as the month and characters 4-7 as the year; character 3 is
        ' skipped. For example, "03/2024" gives month 3, year 2024, and wdtInicio = 1 March 2024.
        ' Parts that are not numeric make CInt throw before any connection is opened.
        wdtInicio = DateSerial(CInt(Mid(wstrMesAno, 4, 4)), CInt(Mid(wstrMesAno, 1, 2)), 1)
        ' wdtFinal is the first day of the next month and serves as an exclusive upper bound
        ' everywhere: the day loops stop before it and the SQL filters use DATA < wdtFinal. From 1
        ' March 2024 it is 1 April 2024, giving 31 day columns; February 2024 gives 29. December
        ' rolls into January of the next year through DateAdd.
        wdtFinal = DateAdd(DateInterval.Month, 1, wdtInicio)

        Dim wobjTableRow As New TableRow

        Dim wobjTableCell As New TableCell
        Dim wobjSQLConnec As New SqlConnection

        ' Credentials come from Session. When gSubAbreDatabase returns anything but True, nothing
        ' is added to sprDetalhe and the page shows an empty table.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), wobjSQLConnec) = True Then

            ' One reader variable is reused for every query below. Each block closes it before the
            ' next gSubOpenDynaset because a SqlConnection allows one open reader at a time unless
            ' multiple active result sets are enabled; the Finally closes whatever is left.
            Dim wobjDynaset As SqlClient.SqlDataReader = Nothing
            Dim wdtDia As Date
            Try

            ' TableSection = TableHeader renders this row inside a thead. It must be the first row
            ' added, because the Table control rejects header rows placed after body rows.
            wobjTableRow = New TableRow
            wobjTableRow.TableSection = TableRowSection.TableHeader

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "tblDetCab tbCenter")
            ' Trim applied to a number turns it into text, so the style value here is "144px". The
            ' day and total columns build "60px" and "72px" the same way.
            wobjTableCell.Style.Add("min-width", Trim(144) & "px")
            wobjTableCell.Text = "Descrição"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            ' Every row in the grid repeats this loop: one cell per calendar day from wdtInicio up
            ' to, but excluding, wdtFinal. Each row therefore has 1 label cell, N day cells and 1
            ' total cell, which keeps the columns aligned.
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "tblDetCab tbCenter")
                wobjTableCell.Style.Add("min-width", Trim(60) & "px")
                ' Header text is the two-digit day, a dash and the abbreviated weekday in the
                ' current culture. For example, 5 March 2024, a Tuesday, gives "05-Tue" under an
                ' English culture.
                wobjTableCell.Text = Format(wdtDia, "dd") & "-" & Format(wdtDia, "ddd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            ' The final column holds each row's month total. Its header is added after the day
            ' loop, so it always sits right after the last day.
            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "tblDetCab tbCenter")
            wobjTableCell.Style.Add("min-width", Trim(72) & "px")
            wobjTableCell.Text = "Total"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            ' Data rows get a text label cell plus day and total cells that carry an ID but no
            ' text. The read loop writes the text later, finding each cell again through
            ' FindControl by that same ID.
            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal lblTotal")
            wobjTableCell.Text = "Vendas Totais"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesTotal SayTotal")
                ' IDs join a fixed prefix to Format(day, "dd"), e.g. "TOTAL_VEND_05" for the 5th.
                ' The fill loop rebuilds this exact string from each result row's DATA, so the
                ' prefix and format must match in both places. Prefixes must also stay distinct
                ' across rows.
                wobjTableCell.ID = "TOTAL_VEND_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal SayTotalGer")
            ' Each row's total cell takes the suffix "_TOT" instead of a day number, so it cannot
            ' collide with the day IDs 01 to 31.
            wobjTableCell.ID = "TOTAL_VEND_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            ' Component rows use the trMesRow classes, while the headline rows use trMesTotal. The
            ' (+) and (-) marks in the labels match the signs these amounts take in the
            ' reconciliation computed in the read loop.
            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Servicos (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "TOTAL_SERV_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "TOTAL_SERV_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Produtos (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "TOTAL_PROD_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "TOTAL_PROD_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Estacionamento (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "TOTAL_ESTA_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "TOTAL_ESTA_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal lblTotal")
            wobjTableCell.Text = "Fechamento de caixa"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesTotal SayTotal")
                wobjTableCell.ID = "TOTAL_FECHA_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal SayTotalGer")
            wobjTableCell.ID = "TOTAL_FECHA_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            ' The six payment rows from Cheques to Dólar use PAGO_ prefixes. Their daily values
            ' are added together for the TOTAL_BATE_ cells and the reconciliation. The dollar
            ' row's prefix is PAGO_DOLA_, while its SQL column is PAGO_DOLAR; the fill loop uses
            ' each name where it belongs.
            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Cheques (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "PAGO_CHEQ_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "PAGO_CHEQ_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "C.Débito (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "PAGO_DEB_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "PAGO_DEB_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "C.Crédito (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "PAGO_CRE_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "PAGO_CRE_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Depósito (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "PAGO_DEP_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "PAGO_DEP_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Reais (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "PAGO_CASH_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "PAGO_CASH_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Dólar (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "PAGO_DOLA_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "PAGO_DOLA_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            ' The cells on this row carry the TOTAL_BATE_ IDs. The read loop fills them with the
            ' day's sum of the six payment columns.
            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal lblTotal")
            wobjTableCell.Text = "Bate Caixa"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesTotal SayTotal")
                wobjTableCell.ID = "TOTAL_BATE_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal SayTotalGer")
            wobjTableCell.ID = "TOTAL_BATE_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            ' The Gorjeta row uses the BATE_CAIX_ prefix and is fed from SUM(VLGORJETA). It is the
            ' first amount subtracted in the reconciliation.
            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Gorjeta (-)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "BATE_CAIX_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "BATE_CAIX_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Cortesia (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "BATE_CORT_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "BATE_CORT_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Pré Venda (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "BATE_PRE_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "BATE_PRE_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Pendura (+)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "BATE_PEND_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "BATE_PEND_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow lblTotal01")
            wobjTableCell.Text = "Recebimento Pendura (-)"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesRow SayTotal01")
                wobjTableCell.ID = "BATE_PENP_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
            wobjTableCell.ID = "BATE_PENP_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            ' Bate Vendas shows, per day, the payment sum adjusted by the five rows just above it.
            ' Diferença below compares that figure with Vendas Totais.
            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal lblTotal")
            wobjTableCell.Text = "Bate Vendas"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesTotal SayTotal")
                wobjTableCell.ID = "BATE_VEND_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal SayTotalGer")
            wobjTableCell.ID = "BATE_VEND_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wobjTableRow = New TableRow

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal lblTotal")
            wobjTableCell.Text = "Diferença"
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                ' Difference cells get no CSS class here. The read loop sets "trMesTotal SayErro"
                ' and text only when the day's difference is non-zero, so balanced days and days
                ' without data stay blank.
                wobjTableCell = New TableCell
                wobjTableCell.ID = "DIFERE_" & Format(wdtDia, "dd")
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            mSubClass(wobjTableCell, "trMesTotal SayTotalGer")
            wobjTableCell.ID = "DIFERE_TOT"
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            wstrSQL = ""

            wstrSQL = wstrSQL & ""

            ' The batch opens with IF EXISTS lookups in tempdb..sysobjects and DROP TABLE
            ' statements for the # tables, then creates them with SELECT ... INTO. Tables named
            ' with # belong to this connection's session, which is what lets the later query read
            ' them.
            wstrSQL = wstrSQL & "IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '#Tmp_HIMVITEM' ) "
            wstrSQL = wstrSQL & "   DROP TABLE #Tmp_HIMVITEM "

            wstrSQL = wstrSQL & "IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '#Tmp_HIMVITEM' ) "
            wstrSQL = wstrSQL & "   DROP TABLE #Tmp_HIMVCORP "

            wstrSQL = wstrSQL & "IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '#Tmp_HIMVCART' ) "
            wstrSQL = wstrSQL & "   DROP TABLE #Tmp_HIMVCART "

            wstrSQL = wstrSQL & "IF EXISTS (SELECT * FROM tempdb..sysobjects where name = '#Tmp_HIMVITEMPRE' ) "
            wstrSQL = wstrSQL & "   DROP TABLE #Tmp_HIMVITEMPRE "

            ' #Tmp_HIMVITEM holds one row per DATA with the summed VALOR_TOT of HIMVITEM for the
            ' month and salon. This sum becomes TOTAL_SERV.
            wstrSQL = wstrSQL & "SELECT  "
            wstrSQL = wstrSQL & "   Y.DATA, "
            wstrSQL = wstrSQL & "   SUM(Y.VALOR_TOT)  AS TOTAL_SERV "
            wstrSQL = wstrSQL & "INTO "
            wstrSQL = wstrSQL & "   #Tmp_HIMVITEM "
            wstrSQL = wstrSQL & "FROM "
            wstrSQL = wstrSQL & "   HIMVITEM Y "
            wstrSQL = wstrSQL & "WHERE "
            ' Dates are sent as unseparated yyyyMMdd literals such as '20240301' and '20240401', a
            ' form SQL Server reads the same way under any language or DATEFORMAT setting. With >=
            ' start and < next-month start, any time on the month's last day is still included.
            wstrSQL = wstrSQL & "   Y.DATA >= '" & Format(wdtInicio, "yyyyMMdd") & "' AND  "
            wstrSQL = wstrSQL & "   Y.DATA <  '" & Format(wdtFinal, "yyyyMMdd") & "' AND  "
            ' The salon code is embedded as a literal with each single quote doubled, so a value
            ' like O'K is sent as 'O''K' and stays one string. The same replacement is repeated in
            ' every query below.
            wstrSQL = wstrSQL & "   Y.Salao  = '" & Replace(modSalao.gSalaoCorr, "'", "''") & "' "
            wstrSQL = wstrSQL & "GROUP BY  "
            wstrSQL = wstrSQL & "   Y.DATA "
            wstrSQL = wstrSQL & " "
            ' #Tmp_HIMVITEMPRE sums HIMVITEMPRE.VALOR_TOT per HIMVCORP.DATA into BATE_PRE. It
            ' reaches HIMVITEMPRE through HIMVITEM, joining first on SALAO and CODIGO, then on
            ' CODBAI and Serv.
            wstrSQL = wstrSQL & "SELECT  "
            wstrSQL = wstrSQL & "   Y.DATA, "
            wstrSQL = wstrSQL & "   SUM(B.VALOR_TOT)  AS BATE_PRE "
            wstrSQL = wstrSQL & "INTO "
            wstrSQL = wstrSQL & "   #Tmp_HIMVITEMPRE "
            wstrSQL = wstrSQL & "FROM "
            wstrSQL = wstrSQL & "   HIMVCORP Y "
            ' Both joins are LEFT joins, so every HIMVCORP row of the month still forms a group.
            ' When nothing matches, SUM over only NULLs yields NULL for that day instead of zero.
            wstrSQL = wstrSQL & "   LEFT JOIN HIMVITEM A  "
            wstrSQL = wstrSQL & "    ON A.SALAO  = Y.SALAO AND "
            wstrSQL = wstrSQL & "       A.CODIGO = Y.CODIGO "
            wstrSQL = wstrSQL & "   LEFT JOIN HIMVITEMPRE B "
            wstrSQL = wstrSQL & "    ON B.SALAO  = A.SALAO AND "
            wstrSQL = wstrSQL & "       B.CODBAI = A.CODIGO AND "
            wstrSQL = wstrSQL & "       B.Serv   = A.Serv "
            wstrSQL = wstrSQL & "WHERE "
            wstrSQL = wstrSQL & "   Y.DATA >= '" & Format(wdtInicio, "yyyyMMdd") & "' AND  "
            wstrSQL = wstrSQL & "   Y.DATA <  '" & Format(wdtFinal, "yyyyMMdd") & "' AND  "
            wstrSQL = wstrSQL & "   Y.Salao  = '" & Replace(modSalao.gSalaoCorr, "'", "''") & "' "
            wstrSQL = wstrSQL & "GROUP BY  "
            wstrSQL = wstrSQL & "   Y.DATA "
            wstrSQL = wstrSQL & " "
            ' #Tmp_HIMVCORP holds the per-day sums taken directly from HIMVCORP. These are the
            ' aliases TOTAL_PROD, TOTAL_ESTA, PAGO_CHEQ, PAGO_DEP, PAGO_CASH, PAGO_DOLAR,
            ' BATE_CAIX, BATE_CORT, BATE_PEND and BATE_PENP that the read loop consumes.
            wstrSQL = wstrSQL & "SELECT  "
            wstrSQL = wstrSQL & "   Y.DATA, "
            wstrSQL = wstrSQL & "   SUM(Y.VlProduto)      AS TOTAL_PROD, "
            wstrSQL = wstrSQL & "   SUM(Y.VLESTAC)        AS TOTAL_ESTA, "
            wstrSQL = wstrSQL & "   SUM(Y.VlrPagCheq)     AS PAGO_CHEQ, "
            wstrSQL = wstrSQL & "   SUM(Y.VlrPagDeposito) AS PAGO_DEP, "
            ' PAGO_CASH works out to cash minus change row by row, with NULL counted as 0. The
            ' first SUM keeps rows where cash exceeds change, and the second subtracts rows where
            ' change exceeds cash. Rows with cash 100 and change 20, and with cash 10 and change
            ' 30, give 80 - 20 = 60.
            wstrSQL = wstrSQL & "   SUM( CASE WHEN COALESCE(Y.VlrPagCash,0) > COALESCE(Y.VLTROCO,0) THEN COALESCE(VlrPagCash,0) - COALESCE(VLTROCO,0) ELSE 0 END ) - "
            wstrSQL = wstrSQL & "   SUM( CASE WHEN COALESCE(Y.VLTROCO,0) > COALESCE(Y.VlrPagCash,0) THEN COALESCE(VLTROCO,0) - COALESCE(VlrPagCash,0) ELSE 0 END ) AS PAGO_CASH, "
            ' PAGO_DOLAR multiplies each row's VlrPagDolr by that row's DOLAR, e.g. 50 × 5.20 =
            ' 260. Rows whose VlrPagDolr is zero, negative or NULL add nothing, and a NULL DOLAR
            ' counts as 0.
            wstrSQL = wstrSQL & "   SUM( CASE WHEN COALESCE(Y.VlrPagDolr,0) > 0 THEN COALESCE(VlrPagDolr,0) * COALESCE(DOLAR,0) ELSE 0 END ) AS PAGO_DOLAR, "
            wstrSQL = wstrSQL & "   SUM(Y.VLGORJETA)      AS BATE_CAIX, "
            wstrSQL = wstrSQL & "   SUM(Y.VLDESC)         AS BATE_CORT, "
            wstrSQL = wstrSQL & "   SUM(Y.VlrPagPend)     AS BATE_PEND, "
            wstrSQL = wstrSQL & "   SUM(Y.VlrPendente)    AS BATE_PENP "
            wstrSQL = wstrSQL & "INTO "
            wstrSQL = wstrSQL & "   #Tmp_HIMVCORP "
            wstrSQL = wstrSQL & "FROM "
            wstrSQL = wstrSQL & "   HIMVCORP Y "
            wstrSQL = wstrSQL & "WHERE "
            wstrSQL = wstrSQL & "   Y.DATA >= '" & Format(wdtInicio, "yyyyMMdd") & "' AND  "
            wstrSQL = wstrSQL & "   Y.DATA <  '" & Format(wdtFinal, "yyyyMMdd") & "' AND  "
            wstrSQL = wstrSQL & "   Y.Salao  = '" & Replace(modSalao.gSalaoCorr, "'", "''") & "' "
            wstrSQL = wstrSQL & "GROUP BY  "
            wstrSQL = wstrSQL & "   Y.DATA "
            wstrSQL = wstrSQL & " "
            ' #Tmp_HIMVCART splits VlrPagCard by FlaTipo: 0 feeds PAGO_CRE and 1 feeds PAGO_DEB.
            ' This matches the credit (FlaTipo = 0) and debit (FlaTipo = 1) card sections built at
            ' the end. Rows with any other FlaTipo count in neither.
            wstrSQL = wstrSQL & "SELECT  "
            wstrSQL = wstrSQL & "   Y.DATA, "
            wstrSQL = wstrSQL & "   SUM(CASE WHEN Y.FlaTipo = 0 THEN Y.VlrPagCard ELSE 0 END) AS PAGO_CRE, "
            wstrSQL = wstrSQL & "   SUM(CASE WHEN Y.FlaTipo = 1 THEN Y.VlrPagCard ELSE 0 END) AS PAGO_DEB "
            wstrSQL = wstrSQL & "INTO "
            wstrSQL = wstrSQL & "   #Tmp_HIMVCART "
            wstrSQL = wstrSQL & "FROM "
            wstrSQL = wstrSQL & "   HIMVCART Y "
            wstrSQL = wstrSQL & "WHERE "
            wstrSQL = wstrSQL & "   Y.DATA >= '" & Format(wdtInicio, "yyyyMMdd") & "' AND  "
            wstrSQL = wstrSQL & "   Y.DATA <  '" & Format(wdtFinal, "yyyyMMdd") & "' AND  "
            wstrSQL = wstrSQL & "   Y.Salao  = '" & Replace(modSalao.gSalaoCorr, "'", "''") & "' "
            wstrSQL = wstrSQL & "GROUP BY  "
            wstrSQL = wstrSQL & "   Y.DATA "
            ' The whole batch runs as one command. The # tables it leaves exist only in this
            ' connection's session, so the next query must use the same wobjSQLConnec and run
            ' after this call.
            Call gSubExecutaSQL(wobjSQLConnec, wstrSQL)

            wstrSQL = ""

            ' The final per-day result puts the HIMVCORP sums beside the service, card and
            ' pre-sale sums. It joins them by DATA and orders the rows by date.
            wstrSQL = wstrSQL & "SELECT "
            wstrSQL = wstrSQL & "   A.DATA, "
            wstrSQL = wstrSQL & "   B.TOTAL_SERV, "
            wstrSQL = wstrSQL & "   A.TOTAL_PROD, "
            wstrSQL = wstrSQL & "   A.TOTAL_ESTA, "
            wstrSQL = wstrSQL & "   A.PAGO_CHEQ, "
            wstrSQL = wstrSQL & "   C.PAGO_DEB, "
            wstrSQL = wstrSQL & "   C.PAGO_CRE, "
            wstrSQL = wstrSQL & "   A.PAGO_DEP, "
            wstrSQL = wstrSQL & "   A.PAGO_CASH, "
            wstrSQL = wstrSQL & "   A.PAGO_DOLAR, "
            wstrSQL = wstrSQL & "   A.BATE_CAIX, "
            wstrSQL = wstrSQL & "   A.BATE_CORT, "
            wstrSQL = wstrSQL & "   D.BATE_PRE, "
            wstrSQL = wstrSQL & "   A.BATE_PEND, "
            wstrSQL = wstrSQL & "   A.BATE_PENP "
            ' #Tmp_HIMVCORP drives the join, so a day with HIMVITEM or card rows but no HIMVCORP
            ' rows produces no result row, and its cells stay blank. Days missing from the joined
            ' tables get NULL in those columns.
            wstrSQL = wstrSQL & "FROM "
            wstrSQL = wstrSQL & "   #Tmp_HIMVCORP A "
            wstrSQL = wstrSQL & "   LEFT JOIN #Tmp_HIMVITEM B "
            wstrSQL = wstrSQL & "      ON B.DATA = A.DATA "
            wstrSQL = wstrSQL & "   LEFT JOIN #Tmp_HIMVCART C "
            wstrSQL = wstrSQL & "      ON C.DATA = A.DATA "
            wstrSQL = wstrSQL & "   LEFT JOIN #Tmp_HIMVITEMPRE D "
            wstrSQL = wstrSQL & "      ON D.DATA = A.DATA "
            wstrSQL = wstrSQL & "ORDER BY "
            wstrSQL = wstrSQL & "   A.DATA "

            ' Everything inside this If writes into the cells built above, so it relies on them
            ' already being in sprDetalhe. If the query does not open, the grid keeps its labels
            ' but shows no figures.
            If gSubOpenDynaset(wobjSQLConnec, wstrSQL, wobjDynaset) = True Then
                Dim wcurTOTAL_VEND As Decimal
                Dim wcurBATE_VEND As Decimal
                Dim wcurDifere As Decimal

                Dim wcurTOTAL_SERV As Decimal
                Dim wcurTOTAL_PROD As Decimal
                Dim wcurTOTAL_ESTA As Decimal

                Dim wcurPAGO_CHEQ As Decimal
                Dim wcurPAGO_DEB As Decimal
                Dim wcurPAGO_CRE As Decimal
                Dim wcurPAGO_DEP As Decimal
                Dim wcurPAGO_CASH As Decimal
                Dim wcurPAGO_DOLAR As Decimal

                Dim wcurTOTAL_BATE As Decimal
                Dim wcurBATE_CAIX As Decimal
                Dim wcurBATE_CORT As Decimal
                Dim wcurBATE_PRE As Decimal
                Dim wcurBATE_PEND As Decimal
                Dim wcurBATE_PENP As Decimal

                ' These are the month accumulators for the _TOT cells. As Decimal, they add
                ' currency amounts without binary floating-point rounding.
                wcurTOTAL_VEND = 0
                wcurTOTAL_SERV = 0
                wcurTOTAL_PROD = 0
                wcurTOTAL_ESTA = 0
                wcurPAGO_CHEQ = 0
                wcurPAGO_DEB = 0
                wcurPAGO_CRE = 0
                wcurPAGO_DEP = 0
                wcurPAGO_CASH = 0
                wcurPAGO_DOLAR = 0
                wcurTOTAL_BATE = 0
                wcurBATE_CAIX = 0
                wcurBATE_CORT = 0
                wcurBATE_PRE = 0
                wcurBATE_PEND = 0
                wcurBATE_PENP = 0
                wcurBATE_VEND = 0
                wcurDifere = 0

                ' Each result row is one day. Format(DATA, "dd") gives the day number, which picks
                ' the matching column in every row of the grid.
                While wobjDynaset.Read()

                    Dim wcurDIFERE_DIA As Decimal
                    Dim wcurTOTAL_VEND_DIA As Decimal
                    Dim wcurBATE_VEND_DIA As Decimal

                    wcurBATE_VEND_DIA = 0

                    wcurTOTAL_VEND_DIA = 0

                    ' Vendas Totais for the day is TOTAL_SERV + TOTAL_PROD + TOTAL_ESTA; for
                    ' example, 1000 + 200 + 50 = 1250.
                    wcurTOTAL_VEND_DIA = gFunMostra(wobjDynaset, "TOTAL_SERV", 0) + gFunMostra(wobjDynaset, "TOTAL_PROD", 0) + gFunMostra(wobjDynaset, "TOTAL_ESTA", 0)
                    wobjTableCell = FindControl("TOTAL_VEND_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(wcurTOTAL_VEND_DIA, "#,##0.00")
                        ' An amount reaches a month total only when its day cell was found, so
                        ' each _TOT cell filled here equals the sum of the figures shown on its
                        ' row.
                        wcurTOTAL_VEND = wcurTOTAL_VEND + wcurTOTAL_VEND_DIA
                    End If
                    wobjTableCell = FindControl("TOTAL_SERV_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "TOTAL_SERV", 0), "#,##0.00")
                        wcurTOTAL_SERV = wcurTOTAL_SERV + gFunMostra(wobjDynaset, "TOTAL_SERV", 0)
                    End If
                    wobjTableCell = FindControl("TOTAL_PROD_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "TOTAL_PROD", 0), "#,##0.00")
                        wcurTOTAL_PROD = wcurTOTAL_PROD + gFunMostra(wobjDynaset, "TOTAL_PROD", 0)
                    End If
                    wobjTableCell = FindControl("TOTAL_ESTA_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "TOTAL_ESTA", 0), "#,##0.00")
                        wcurTOTAL_ESTA = wcurTOTAL_ESTA + gFunMostra(wobjDynaset, "TOTAL_ESTA", 0)
                    End If
                    wobjTableCell = FindControl("PAGO_CHEQ_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "PAGO_CHEQ", 0), "#,##0.00")
                        wcurPAGO_CHEQ = wcurPAGO_CHEQ + gFunMostra(wobjDynaset, "PAGO_CHEQ", 0)
                    End If
                    wobjTableCell = FindControl("PAGO_DEB_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "PAGO_DEB", 0), "#,##0.00")
                        wcurPAGO_DEB = wcurPAGO_DEB + gFunMostra(wobjDynaset, "PAGO_DEB", 0)
                    End If
                    wobjTableCell = FindControl("PAGO_CRE_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "PAGO_CRE", 0), "#,##0.00")
                        wcurPAGO_CRE = wcurPAGO_CRE + gFunMostra(wobjDynaset, "PAGO_CRE", 0)
                    End If
                    wobjTableCell = FindControl("PAGO_DEP_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "PAGO_DEP", 0), "#,##0.00")
                        wcurPAGO_DEP = wcurPAGO_DEP + gFunMostra(wobjDynaset, "PAGO_DEP", 0)
                    End If
                    wobjTableCell = FindControl("PAGO_CASH_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "PAGO_CASH", 0), "#,##0.00")
                        wcurPAGO_CASH = wcurPAGO_CASH + gFunMostra(wobjDynaset, "PAGO_CASH", 0)
                    End If
                    wobjTableCell = FindControl("PAGO_DOLA_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "PAGO_DOLAR", 0), "#,##0.00")
                        wcurPAGO_DOLAR = wcurPAGO_DOLAR + gFunMostra(wobjDynaset, "PAGO_DOLAR", 0)
                    End If
                    ' The TOTAL_BATE_ cells get the sum of the six payment columns: PAGO_CHEQ,
                    ' PAGO_DEB, PAGO_CRE, PAGO_DEP, PAGO_CASH and PAGO_DOLAR.
                    wobjTableCell = FindControl("TOTAL_BATE_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "PAGO_CHEQ", 0) + gFunMostra(wobjDynaset, "PAGO_DEB", 0) + gFunMostra(wobjDynaset, "PAGO_CRE", 0) + gFunMostra(wobjDynaset, "PAGO_DEP", 0) + gFunMostra(wobjDynaset, "PAGO_CASH", 0) + +gFunMostra(wobjDynaset, "PAGO_DOLAR", 0), "#,##0.00")
                        wcurTOTAL_BATE = wcurTOTAL_BATE + gFunMostra(wobjDynaset, "PAGO_CHEQ", 0) + gFunMostra(wobjDynaset, "PAGO_DEB", 0) + gFunMostra(wobjDynaset, "PAGO_CRE", 0) + gFunMostra(wobjDynaset, "PAGO_DEP", 0) + gFunMostra(wobjDynaset, "PAGO_CASH", 0) + +gFunMostra(wobjDynaset, "PAGO_DOLAR", 0)
                    End If
                    wobjTableCell = FindControl("BATE_CAIX_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "BATE_CAIX", 0), "#,##0.00")
                        wcurBATE_CAIX = wcurBATE_CAIX + gFunMostra(wobjDynaset, "BATE_CAIX", 0)
                    End If
                    wobjTableCell = FindControl("BATE_CORT_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "BATE_CORT", 0), "#,##0.00")
                        wcurBATE_CORT = wcurBATE_CORT + gFunMostra(wobjDynaset, "BATE_CORT", 0)
                    End If
                    wobjTableCell = FindControl("BATE_PRE_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "BATE_PRE", 0), "#,##0.00")
                        wcurBATE_PRE = wcurBATE_PRE + gFunMostra(wobjDynaset, "BATE_PRE", 0)
                    End If
                    wobjTableCell = FindControl("BATE_PEND_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "BATE_PEND", 0), "#,##0.00")
                        wcurBATE_PEND = wcurBATE_PEND + gFunMostra(wobjDynaset, "BATE_PEND", 0)
                    End If
                    wobjTableCell = FindControl("BATE_PENP_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "BATE_PENP", 0), "#,##0.00")
                        wcurBATE_PENP = wcurBATE_PENP + gFunMostra(wobjDynaset, "BATE_PENP", 0)
                    End If

                    ' The reconciliation starts from the same six-payment sum written to the
                    ' TOTAL_BATE_ cell.
                    wcurBATE_VEND_DIA = wcurBATE_VEND_DIA + gFunMostra(wobjDynaset, "PAGO_CHEQ", 0) + gFunMostra(wobjDynaset, "PAGO_DEB", 0) + gFunMostra(wobjDynaset, "PAGO_CRE", 0) + gFunMostra(wobjDynaset, "PAGO_DEP", 0) + gFunMostra(wobjDynaset, "PAGO_CASH", 0) + gFunMostra(wobjDynaset, "PAGO_DOLAR", 0)
                    ' It then subtracts BATE_CAIX, adds BATE_CORT, BATE_PRE and BATE_PEND, and
                    ' subtracts BATE_PENP. For example, payments 1200, BATE_CAIX 100, BATE_CORT
                    ' 50, BATE_PRE 0, BATE_PEND 100 and BATE_PENP 0 give 1200 - 100 + 50 + 0 + 100
                    ' - 0 = 1250.
                    wcurBATE_VEND_DIA = wcurBATE_VEND_DIA - gFunMostra(wobjDynaset, "BATE_CAIX", 0) + gFunMostra(wobjDynaset, "BATE_CORT", 0) + gFunMostra(wobjDynaset, "BATE_PRE", 0) + gFunMostra(wobjDynaset, "BATE_PEND", 0) - gFunMostra(wobjDynaset, "BATE_PENP", 0)

                    wobjTableCell = FindControl("BATE_VEND_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(wcurBATE_VEND_DIA, "#,##0.00")
                        wcurBATE_VEND = wcurBATE_VEND + wcurBATE_VEND_DIA
                    End If

                    ' The difference is sales minus reconciled payments; with the figures above,
                    ' 1250 - 1250 = 0. Unlike the other accumulators, wcurDifere is summed whether
                    ' or not the day's cell is found.
                    wcurDIFERE_DIA = wcurTOTAL_VEND_DIA - wcurBATE_VEND_DIA
                    wcurDifere = wcurDifere + wcurDIFERE_DIA
                    ' Only non-zero days are styled and written. If PAGO_CASH had been 380 instead
                    ' of 400, payments would be 1180, the reconciled figure 1230, and the cell
                    ' would show 20.00 with the SayErro class.
                    If wcurDIFERE_DIA <> 0 Then
                        wobjTableCell = FindControl("DIFERE_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                        If wobjTableCell IsNot Nothing Then
                            mSubClass(wobjTableCell, "trMesTotal SayErro")
                            wobjTableCell.Text = Format(wcurDIFERE_DIA, "#,##0.00")
                        End If
                    End If

                End While

                ' After the last row, each month total goes into its _TOT cell using the same
                ' #,##0.00 pattern as the day cells. For example, 12345.6 is shown as 12,345.60,
                ' with the current culture's separators.
                wobjTableCell = FindControl("TOTAL_VEND_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurTOTAL_VEND, "#,##0.00")
                End If

                wobjTableCell = FindControl("TOTAL_SERV_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurTOTAL_SERV, "#,##0.00")
                End If

                wobjTableCell = FindControl("TOTAL_PROD_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurTOTAL_PROD, "#,##0.00")
                End If

                wobjTableCell = FindControl("TOTAL_ESTA_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurTOTAL_ESTA, "#,##0.00")
                End If

                wobjTableCell = FindControl("PAGO_CHEQ_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurPAGO_CHEQ, "#,##0.00")
                End If

                wobjTableCell = FindControl("PAGO_DEB_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurPAGO_DEB, "#,##0.00")
                End If

                wobjTableCell = FindControl("PAGO_CRE_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurPAGO_CRE, "#,##0.00")
                End If

                wobjTableCell = FindControl("PAGO_DEP_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurPAGO_DEP, "#,##0.00")
                End If

                wobjTableCell = FindControl("PAGO_CASH_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurPAGO_CASH, "#,##0.00")
                End If

                wobjTableCell = FindControl("PAGO_DOLA_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurPAGO_DOLAR, "#,##0.00")
                End If

                wobjTableCell = FindControl("TOTAL_BATE_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurTOTAL_BATE, "#,##0.00")
                End If

                wobjTableCell = FindControl("BATE_CAIX_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurBATE_CAIX, "#,##0.00")
                End If

                wobjTableCell = FindControl("BATE_CORT_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurBATE_CORT, "#,##0.00")
                End If

                wobjTableCell = FindControl("BATE_PRE_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurBATE_PRE, "#,##0.00")
                End If

                wobjTableCell = FindControl("BATE_PEND_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurBATE_PEND, "#,##0.00")
                End If

                wobjTableCell = FindControl("BATE_PENP_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurBATE_PENP, "#,##0.00")
                End If

                wobjTableCell = FindControl("BATE_VEND_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurBATE_VEND, "#,##0.00")
                End If

                wobjTableCell = FindControl("DIFERE_TOT")
                If wobjTableCell IsNot Nothing Then
                    wobjTableCell.Text = Format(wcurDifere, "#,##0.00")
                End If

                ' The reader is closed here so it is free before the card queries reuse
                ' wobjDynaset on the same connection.
                wobjDynaset.Close()

            End If

            '*----------------------------------------------------------------------------*'
            '*
            '*----------------------------------------------------------------------------*'
            wobjTableRow = New TableRow

            ' This blank spacer row separates the daily figures from the card breakdowns. It gets
            ' 1 + N + 1 empty cells, the same count as every other row, so the table stays
            ' rectangular.
            wobjTableCell = New TableCell
            wobjTableRow.Cells.Add(wobjTableCell)

            wdtDia = wdtInicio
            While wdtDia < wdtFinal
                wobjTableCell = New TableCell
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
            End While

            wobjTableCell = New TableCell
            wobjTableRow.Cells.Add(wobjTableCell)

            sprDetalhe.Rows.Add(wobjTableRow)

            ' The debit card list holds each distinct CodCart/DesCart from TabCartEle that has
            ' HIMVCART rows with FlaTipo = 1 for this month and salon, ordered by name. The comma
            ' join plus the WHERE equality acts as an inner join, so cards without movements get
            ' no row.
            wstrSQL = ""
            wstrSQL = wstrSQL & "SELECT "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   TabCartao.DesCart "
            wstrSQL = wstrSQL & "FROM "
            wstrSQL = wstrSQL & "   HIMVCART , "
            wstrSQL = wstrSQL & "   TabCartEle AS TabCartao   "
            wstrSQL = wstrSQL & "WHERE "
            wstrSQL = wstrSQL & "   TabCartao.CodCart = HIMVCART.CodOpeCard AND "
            wstrSQL = wstrSQL & "   HIMVCART.DATA  >= '" & Format(wdtInicio, "yyyyMMdd") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.DATA  <  '" & Format(wdtFinal, "yyyyMMdd") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.SALAO =  '" & Replace(modSalao.gSalaoCorr, "'", "''") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.FlaTipo = 1  "
            wstrSQL = wstrSQL & "GROUP BY "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   TabCartao.DesCart "
            wstrSQL = wstrSQL & "ORDER BY "
            wstrSQL = wstrSQL & "   TabCartao.DesCart "
            ' The section header row is added as soon as the query opens, before any card is read.
            ' Its cells have no IDs because nothing writes to them.
            If gSubOpenDynaset(wobjSQLConnec, wstrSQL, wobjDynaset) = True Then

                wobjTableRow = New TableRow

                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesTotal lblTotal")
                wobjTableCell.Text = "Cartão de Débito"
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = wdtInicio
                While wdtDia < wdtFinal
                    wobjTableCell = New TableCell
                    mSubClass(wobjTableCell, "trMesTotal SayTotal")
                    wobjTableRow.Cells.Add(wobjTableCell)

                    wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
                End While

                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesTotal SayTotalGer")
                wobjTableRow.Cells.Add(wobjTableCell)

                sprDetalhe.Rows.Add(wobjTableRow)

                ' Each card read adds one row labelled with DesCart, in the name order of the
                ' query.
                While wobjDynaset.Read()

                    wobjTableRow = New TableRow

                    wobjTableCell = New TableCell
                    mSubClass(wobjTableCell, "trMesRow lblTotal01")
                    wobjTableCell.Text = gFunMostra(wobjDynaset, "DesCart", "")
                    wobjTableRow.Cells.Add(wobjTableCell)

                    wdtDia = wdtInicio
                    While wdtDia < wdtFinal
                        wobjTableCell = New TableCell
                        mSubClass(wobjTableCell, "trMesRow SayTotal01")
                        ' Card cell IDs insert the code padded to four digits: card 7 on the 5th
                        ' becomes "CD_0007_05", and its total cell is "CD_0007_TOT". The fill
                        ' query below must format CodCart the same way to find these cells.
                        wobjTableCell.ID = "CD_" & Format(gFunMostra(wobjDynaset, "CodCart", 0), "0000") & "_" & Format(wdtDia, "dd")
                        wobjTableRow.Cells.Add(wobjTableCell)

                        wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
                    End While

                    wobjTableCell = New TableCell
                    mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
                    wobjTableCell.ID = "CD_" & Format(gFunMostra(wobjDynaset, "CodCart", 0), "0000") & "_TOT"
                    wobjTableRow.Cells.Add(wobjTableCell)

                    sprDetalhe.Rows.Add(wobjTableRow)

                End While
                wobjDynaset.Close()
            End If

            ' This query gives debit amounts per card per day, ordered by CodCart then DATA. That
            ' ordering is what lets the loop below finish one card's total before starting the
            ' next.
            wstrSQL = ""
            wstrSQL = wstrSQL & "SELECT "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   HIMVCART.DATA, "
            wstrSQL = wstrSQL & "   Sum(HIMVCART.VlrPagCard) as TOTAL "
            wstrSQL = wstrSQL & "FROM "
            wstrSQL = wstrSQL & "   HIMVCART , "
            wstrSQL = wstrSQL & "   TabCartEle AS TabCartao  "
            wstrSQL = wstrSQL & "WHERE "
            wstrSQL = wstrSQL & "   TabCartao.CodCart = HIMVCART.CodOpeCard AND "
            wstrSQL = wstrSQL & "   HIMVCART.DATA  >= '" & Format(wdtInicio, "yyyyMMdd") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.DATA  <  '" & Format(wdtFinal, "yyyyMMdd") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.SALAO =  '" & Replace(modSalao.gSalaoCorr, "'", "''") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.FlaTipo = 1  "
            wstrSQL = wstrSQL & "GROUP BY "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   HIMVCART.DATA "
            wstrSQL = wstrSQL & "ORDER BY "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   HIMVCART.DATA "
            If gSubOpenDynaset(wobjSQLConnec, wstrSQL, wobjDynaset) = True Then

                Dim wintCodCart As Integer
                Dim wcurTotCart As Decimal

                ' wintCodCart holds the card being summed, with 0 meaning none yet. A card whose
                ' code is 0 therefore never registers as a change, and no _TOT value is written
                ' for it.
                wintCodCart = 0
                wcurTotCart = 0

                While wobjDynaset.Read()

                    ' This is a control break: when the code changes, the previous card's sum goes
                    ' to its _TOT cell and the sum restarts. For rows (7, 03, 100), (7, 05, 50)
                    ' and (12, 03, 30), reaching card 12 writes 150 to CD_0007_TOT.
                    If wintCodCart <> gFunMostra(wobjDynaset, "CodCart", 0) Then
                        If wintCodCart <> 0 Then
                            Dim wobjTableCell2 As TableCell
                            wobjTableCell2 = FindControl("CD_" & Format(wintCodCart, "0000") & "_TOT")
                            If wobjTableCell2 IsNot Nothing Then
                                wobjTableCell2.Text = Format(wcurTotCart, "#,##0.00")
                            End If
                        End If
                        wintCodCart = gFunMostra(wobjDynaset, "CodCart", 0)
                        wcurTotCart = 0
                    End If

                    ' Each row's TOTAL goes into its card's day cell. It is added to the running
                    ' sum only when that cell exists, so a card absent from the list query
                    ' contributes nothing.
                    wobjTableCell = FindControl("CD_" & Format(gFunMostra(wobjDynaset, "CodCart", 0), "0000") & "_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "TOTAL", 0), "#,##0.00")
                        wcurTotCart = wcurTotCart + gFunMostra(wobjDynaset, "TOTAL", 0)
                    End If

                End While

                ' The last card has no later change to trigger its write, so its total is written
                ' here. In the example above, this writes 30 to CD_0012_TOT.
                If wintCodCart <> 0 Then
                    wobjTableCell = FindControl("CD_" & Format(wintCodCart, "0000") & "_TOT")
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(wcurTotCart, "#,##0.00")
                    End If
                End If

                ' The reader is closed before the credit card queries reopen wobjDynaset on the
                ' same connection.
                wobjDynaset.Close()
            End If

            ' The credit card list uses the same shape as the debit list. It reads names from
            ' TabCartao instead of TabCartEle and keeps rows with FlaTipo = 0.
            wstrSQL = ""
            wstrSQL = wstrSQL & "SELECT "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   TabCartao.DesCart "
            wstrSQL = wstrSQL & "FROM "
            wstrSQL = wstrSQL & "   HIMVCART , "
            wstrSQL = wstrSQL & "   TabCartao  "
            wstrSQL = wstrSQL & "WHERE "
            wstrSQL = wstrSQL & "   TabCartao.CodCart = HIMVCART.CodOpeCard AND "
            wstrSQL = wstrSQL & "   HIMVCART.DATA  >= '" & Format(wdtInicio, "yyyyMMdd") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.DATA  <  '" & Format(wdtFinal, "yyyyMMdd") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.SALAO =  '" & Replace(modSalao.gSalaoCorr, "'", "''") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.FlaTipo = 0  "
            wstrSQL = wstrSQL & "GROUP BY "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   TabCartao.DesCart "
            wstrSQL = wstrSQL & "ORDER BY "
            wstrSQL = wstrSQL & "   TabCartao.DesCart "
            ' As in the debit section, the header row goes in before any card row is read.
            If gSubOpenDynaset(wobjSQLConnec, wstrSQL, wobjDynaset) = True Then

                wobjTableRow = New TableRow

                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesTotal lblTotal")
                wobjTableCell.Text = "Cartão de Crédito"
                wobjTableRow.Cells.Add(wobjTableCell)

                wdtDia = wdtInicio
                While wdtDia < wdtFinal
                    wobjTableCell = New TableCell
                    mSubClass(wobjTableCell, "trMesTotal SayTotal")
                    wobjTableRow.Cells.Add(wobjTableCell)

                    wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
                End While

                wobjTableCell = New TableCell
                mSubClass(wobjTableCell, "trMesTotal SayTotalGer")
                wobjTableRow.Cells.Add(wobjTableCell)

                sprDetalhe.Rows.Add(wobjTableRow)

                While wobjDynaset.Read()

                    wobjTableRow = New TableRow

                    wobjTableCell = New TableCell
                    mSubClass(wobjTableCell, "trMesRow lblTotal01")
                    wobjTableCell.Text = gFunMostra(wobjDynaset, "DesCart", "")
                    wobjTableRow.Cells.Add(wobjTableCell)

                    wdtDia = wdtInicio
                    While wdtDia < wdtFinal
                        wobjTableCell = New TableCell
                        mSubClass(wobjTableCell, "trMesRow SayTotal01")
                        ' Credit cells use the CC_ prefix, so a credit card and a debit card with
                        ' the same code get distinct IDs, e.g. "CC_0007_05" beside "CD_0007_05".
                        wobjTableCell.ID = "CC_" & Format(gFunMostra(wobjDynaset, "CodCart", 0), "0000") & "_" & Format(wdtDia, "dd")
                        wobjTableRow.Cells.Add(wobjTableCell)

                        wdtDia = DateAdd(DateInterval.Day, 1, wdtDia)
                    End While

                    wobjTableCell = New TableCell
                    mSubClass(wobjTableCell, "trMesRow SayTotalGer01")
                    wobjTableCell.ID = "CC_" & Format(gFunMostra(wobjDynaset, "CodCart", 0), "0000") & "_TOT"
                    wobjTableRow.Cells.Add(wobjTableCell)

                    sprDetalhe.Rows.Add(wobjTableRow)

                End While
                wobjDynaset.Close()
            End If

            ' This query gives credit amounts per card per day from TabCartao with FlaTipo = 0,
            ' ordered by code then date so the same control-break fill as the debit section works.
            wstrSQL = ""
            wstrSQL = wstrSQL & "SELECT "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   HIMVCART.DATA, "
            wstrSQL = wstrSQL & "   Sum(HIMVCART.VlrPagCard) as TOTAL "
            wstrSQL = wstrSQL & "FROM "
            wstrSQL = wstrSQL & "   HIMVCART , "
            wstrSQL = wstrSQL & "   TabCartao  "
            wstrSQL = wstrSQL & "WHERE "
            wstrSQL = wstrSQL & "   TabCartao.CodCart = HIMVCART.CodOpeCard AND "
            wstrSQL = wstrSQL & "   HIMVCART.DATA  >= '" & Format(wdtInicio, "yyyyMMdd") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.DATA  <  '" & Format(wdtFinal, "yyyyMMdd") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.SALAO =  '" & Replace(modSalao.gSalaoCorr, "'", "''") & "' AND "
            wstrSQL = wstrSQL & "   HIMVCART.FlaTipo = 0  "
            wstrSQL = wstrSQL & "GROUP BY "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   HIMVCART.DATA "
            wstrSQL = wstrSQL & "ORDER BY "
            wstrSQL = wstrSQL & "   TabCartao.CodCart, "
            wstrSQL = wstrSQL & "   HIMVCART.DATA "
            If gSubOpenDynaset(wobjSQLConnec, wstrSQL, wobjDynaset) = True Then

                Dim wintCodCart As Integer
                Dim wcurTotCart As Decimal

                wintCodCart = 0
                wcurTotCart = 0

                While wobjDynaset.Read()

                    ' The control break repeats the debit logic, with its own wintCodCart and
                    ' wcurTotCart declared in this block and starting again from 0.
                    If wintCodCart <> gFunMostra(wobjDynaset, "CodCart", 0) Then
                        If wintCodCart <> 0 Then
                            Dim wobjTableCell2 As TableCell
                            wobjTableCell2 = FindControl("CC_" & Format(wintCodCart, "0000") & "_TOT")
                            If wobjTableCell2 IsNot Nothing Then
                                wobjTableCell2.Text = Format(wcurTotCart, "#,##0.00")
                            End If
                        End If
                        wintCodCart = gFunMostra(wobjDynaset, "CodCart", 0)
                        wcurTotCart = 0
                    End If

                    wobjTableCell = FindControl("CC_" & Format(gFunMostra(wobjDynaset, "CodCart", 0), "0000") & "_" & Format(gFunMostra(wobjDynaset, "DATA", ""), "dd"))
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(gFunMostra(wobjDynaset, "TOTAL", 0), "#,##0.00")
                        wcurTotCart = wcurTotCart + gFunMostra(wobjDynaset, "TOTAL", 0)
                    End If

                End While

                ' This writes the last credit card's total, which no later code change would
                ' trigger.
                If wintCodCart <> 0 Then
                    wobjTableCell = FindControl("CC_" & Format(wintCodCart, "0000") & "_TOT")
                    If wobjTableCell IsNot Nothing Then
                        wobjTableCell.Text = Format(wcurTotCart, "#,##0.00")
                    End If
                End If

                wobjDynaset.Close()
            End If

            Finally
                ' Runs on success and on exception. It closes any reader still open; closing a
                ' SqlDataReader that is already closed has no effect.
                If wobjDynaset IsNot Nothing Then wobjDynaset.Close()
                ' Disposing the SqlConnection also closes it, which ends the session and with it
                ' the # temp tables created by the batch.
                wobjSQLConnec.Dispose()
            End Try
        End If
    End Sub

End Class
