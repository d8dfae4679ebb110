' Builds a printable report of product outflows for a date range, grouped by store code and
' sub-account name, from the query-string values DataDe, DataAte and cboProfiss. Page_Load sends
' expired sessions to the error page. On a postback it calls mSubCarregaTela, which opens the
' connection, passes it to gSubImprimeSaiProd and closes it afterwards. gSubImprimeSaiProd runs
' one grouped query and walks the sorted reader with a control break, adding one DIV and table per
' group to Content_scroll. Timer1 is enabled only on the first, non-postback request.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

Partial Public Class frmComProdProf_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' An empty user ID in the session counts as expired. The message and return URL are stored
        ' in the session, and the body's onload script navigates the parent document to the error
        ' page.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If

        ' The report is built only on postback. The initial request renders just the page shell.
        If IsPostBack Then
            mSubCarregaTela()
        End If

        Timer1.Enabled = Not IsPostBack

    End Sub

    Private Sub mSubCarregaTela()

        Dim vDbSys As SqlConnection
        vDbSys = New SqlConnection()

        ' On success the report is built and the connection closed here. gSubImprimeSaiProd closes
        ' only its reader. On failure the panel shows the text held in gsErro.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), vDbSys) = True Then

            Dim vBdSys As SqlDataReader
            Dim vCmd As String = ""

            vBdSys = Nothing

            gSubImprimeSaiProd(vDbSys)

            PnlContent2.Visible = True

            vDbSys.Close()

        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If
    End Sub

    ''' <summary>
    ''' Reads the period and profession filter from the query string and runs a single aggregate
    ''' query. It expects the rows sorted by store code and sub-account name, and starts a new table
    ''' each time either value changes.
    ''' </summary>
    Public Sub gSubImprimeSaiProd(ByVal vDbSys As SqlConnection)

        'PARÂMETROS
        Dim vBdSys As SqlDataReader = Nothing
        Dim vCmd As String

        Dim vValorTot As Decimal = 0
        Dim vValorLucr As Decimal = 0
        Dim vQtde As Integer = 0

        Dim vDtaEntDe As String
        Dim vDtaEntAte As String

        Dim vProfiss As String

        Dim vNomeSal As String
        Dim vCodProf As String

        vDtaEntDe = Request.QueryString("DataDe")
        vDtaEntAte = Request.QueryString("DataAte")
        vProfiss = Request.QueryString("cboProfiss")

        Dim vImpLoja As String
        Dim vConteudo As HtmlGenericControl
        Dim vTable As Table
        Dim vTRow As TableRow
        Dim vTCell As TableCell
        vImpLoja = ""

        vConteudo = New HtmlGenericControl("DIV")

        'PRINT TABELA IMPLANTAÇÃO
        vTable = New Table

        'Print Titulo ----------------------------------*
        vTRow = New TableRow

        vTCell = New TableCell

        ' The title is set before the dates are reformatted, so it shows the period exactly as it
        ' arrived in the query string.
        vImpLoja = "Saída de Produtos (Profissional): Período de " & vDtaEntDe & " até " & vDtaEntAte
        header_print.InnerText = vImpLoja

        ' Rearranges a dd/mm/yyyy string into yyyymmdd for the string comparison on DtaEnt.
        ' Characters 7-10 give the year, 4-5 the month and 1-2 the day.
        vDtaEntDe = Mid(vDtaEntDe, 7, 4) & Mid(vDtaEntDe, 4, 2) & Mid(vDtaEntDe, 1, 2)
        vDtaEntAte = Mid(vDtaEntAte, 7, 4) & Mid(vDtaEntAte, 4, 2) & Mid(vDtaEntAte, 1, 2)


        vCmd = ""
        vCmd += "SELECT "
        vCmd += "   SysContaContabil.CODIGO as SALAO, "
        vCmd += "   SysSubContaContabil.NomSubCta as COD_PROF, "
        vCmd += "   StCadPro.CodPrd as CODMAT, "
        vCmd += "   StCadPro.Descricao , "
        ' Movements with SeqSubConta = 0 get the literal label <<SALAO>> in place of a sub-account
        ' name. MAX picks a single label per group.
        vCmd += "   MAX(CASE WHEN StMovSaida.SeqSubConta = 0 THEN '<<SALAO>>' ELSE SysSubContaContabil.NomSubCta END ) AS NOME,"
        ' Rows whose TipMov is not 'S' are negated, so they reduce both quantity and value. For
        ' example, 5 out and 2 back give Qtde 3.
        vCmd += "   SUM(CASE WHEN StMovSaida.TipMov = 'S' THEN StMovItemSol.Qtde ELSE -StMovItemSol.Qtde END) as Qtde , "
        vCmd += "   SUM(CASE WHEN StMovSaida.TipMov = 'S' THEN StMovItemSol.VlrTotal ELSE -StMovItemSol.VlrTotal END) as SumValor_Tot "
        vCmd += "FROM "
        vCmd += "   StMovSaida "
        vCmd += "   LEFT JOIN StMovItemSol "
        vCmd += "     ON StMovItemSol.CodLoj = StMovSaida.CodLoj and "
        vCmd += "        StMovItemSol.CodMov = StMovSaida.CodMov "
        vCmd += "   LEFT JOIN SysContaContabil "
        vCmd += "     ON SysContaContabil.SeqReg = StMovSaida.CodLoj "
        vCmd += "   LEFT JOIN SysSubContaContabil "
        vCmd += "     ON SysSubContaContabil.SeqReg = StMovSaida.SeqSubConta "
        vCmd += "   LEFT JOIN StCadPro "
        vCmd += "     ON StCadPro.CodPrd = StMovItemSol.CodMat "
        vCmd += "WHERE "
        ' Only movements with no CodPed are counted.
        vCmd += "      StMovSaida.CodPed IS NULL AND "
        ' "000" means every profession. Any other code is prefixed with '0' and compared with
        ' characters 3-6 of CodSubCta, so "123" must match "0123".
        If Not vProfiss = "000" Then
            vCmd += "      substring(SysSubContaContabil.CodSubCta,3,4) = '0" & Replace(vProfiss, "'", "''") & "' AND "
        End If
        vCmd += "      StMovSaida.DtaEnt >= '" & Replace(vDtaEntDe, "'", "''") & "' AND "
        vCmd += "      StMovSaida.DtaEnt <= '" & Replace(vDtaEntAte, "'", "''") & "' "
        vCmd += "group by SysContaContabil.CODIGO ,"
        vCmd += "         SysSubContaContabil.NomSubCta, "
        vCmd += "         StCadPro.CodPrd, "
        vCmd += "         StCadPro.Descricao "
        ' The ORDER BY keys start with the same store code and sub-account name that the control
        ' break below compares. Without that order, one group would be split into several tables.
        vCmd += "ORDER by SysContaContabil.CODIGO ,"
        vCmd += "         SysSubContaContabil.NomSubCta, "
        vCmd += "         StCadPro.CodPrd, "
        vCmd += "         StCadPro.Descricao "


        'Detalhes Tabela
        Dim vCont As Integer = 0
        If gSubOpenDynaset(vDbSys, vCmd, vBdSys) Then

            Dim vEofSeg As Boolean = True
            ' Primes the reader. If the query returns no rows, vEofSeg stays True, no group tables
            ' are added, and only the title is shown.
            If vBdSys.Read() Then vEofSeg = False

            ' Outer loop: one pass per store/sub-account group. The current reader row is always
            ' the first row of the group.
            Do While vEofSeg = False
                'Retornando Variavel
                vNomeSal = gFunMostra(vBdSys, "SALAO", "")
                vCodProf = gFunMostra(vBdSys, "COD_PROF", "")

                vConteudo = New HtmlGenericControl("DIV")
                ' Each group sits in its own DIV with the PageBreak class, so groups print on
                ' separate pages.
                vConteudo.Attributes.Add("class", "PageBreak")

                'PRINT TABELA
                vTable = New Table
                vTable.CssClass = "tblDetalhe"
                vTable.CellPadding = 0
                vTable.CellSpacing = 0
                vTable.Width = Unit.Percentage(100)
                vTable.BorderWidth = Unit.Pixel(0)
                vTable.HorizontalAlign = HorizontalAlign.Center

                Dim vTRowTitle As TableRow
                Dim vTCellTitle As TableCell

                'Print Titulo ----------------------------------*
                vTRowTitle = New TableRow
                vTRowTitle.TableSection = TableRowSection.TableHeader

                vTCellTitle = New TableCell
                vTCellTitle.Attributes.Add("class", "tblDetCab tbCenter")
                vTCellTitle.Style.Add("width", Trim(360) & "px")
                vTCellTitle.Text = "Produto"
                vTRowTitle.Cells.Add(vTCellTitle)

                vTCellTitle = New TableCell
                vTCellTitle.Attributes.Add("class", "tblDetCab tbCenter")
                vTCellTitle.Style.Add("width", Trim(168) & "px")
                vTCellTitle.Text = "Valor Unit"
                vTRowTitle.Cells.Add(vTCellTitle)

                vTCellTitle = New TableCell
                vTCellTitle.Attributes.Add("class", "tblDetCab tbCenter")
                vTCellTitle.Style.Add("width", Trim(84) & "px")
                vTCellTitle.Text = "Qtde"
                vTRowTitle.Cells.Add(vTCellTitle)

                vTCellTitle = New TableCell
                vTCellTitle.Attributes.Add("class", "tblDetCab tbCenter")
                vTCellTitle.Style.Add("width", Trim(168) & "px")
                vTCellTitle.Text = "Valor Total"
                vTRowTitle.Cells.Add(vTCellTitle)

                vTable.Rows.Add(vTRowTitle)

                'Print Profissional
                vTRow = New TableRow
                vTRow.Attributes.Add("class", "tdHeadProf")

                vTCell = New TableCell
                ' vCodProf is passed as the default argument for NOME.
                vTCell.Text = "Profissional : " + (gFunMostra(vBdSys, "NOME", vCodProf))
                vTCell.ColumnSpan = 4
                vTCell.Style.Add("text-align", "left")
                vTRow.Cells.Add(vTCell)

                vTable.Rows.Add(vTRow)

                ' The value total and the zebra counter restart for each group.
                vValorTot = 0
                vCont = 0


                Do While vEofSeg = False

                    ' On a key change the inner loop exits without calling Read. The outer loop
                    ' then reuses this same row as the first row of the next group.
                    If vNomeSal <> gFunMostra(vBdSys, "SALAO", "") Or vCodProf <> gFunMostra(vBdSys, "COD_PROF", "") Then
                        Exit Do
                    End If


                    vTRow = New TableRow
                    vTRow.Attributes.Add("class", "tdDetTd")

                    'Linhas com cores diferentes
                    If vCont Mod 2 = 0 Then
                        vTRow.Attributes.Add("tipo", "1")
                    Else
                        vTRow.Attributes.Add("tipo", "2")
                    End If
                    vCont += 1

                    vTCell = New TableCell
                    vTCell.Text = gFunMostra(vBdSys, "DESCRICAO", "")
                    vTCell.Style.Add("text-align", "left")
                    vTRow.Cells.Add(vTCell)

                    vValorLucr = gFunMostra(vBdSys, "SumValor_Tot", 0)
                    vValorTot += vValorLucr
                    vQtde = gFunMostra(vBdSys, "Qtde", 0)

                    vTCell = New TableCell
                    ' The unit value is the net total divided by the net quantity, e.g. 150.00 / 3
                    ' shows 50.00. A net quantity of zero shows 0.00 instead of dividing.
                    If Not vQtde = 0 Then
                        vTCell.Text = Format(vValorLucr / vQtde, "#,##0.00")
                    Else
                        vTCell.Text = Format(0, "#,##0.00")
                    End If
                    vTCell.Style.Add("text-align", "center")
                    vTRow.Cells.Add(vTCell)

                    vTCell = New TableCell
                    vTCell.Text = Format(vQtde, "0.00")
                    vTCell.Style.Add("text-align", "right")
                    vTRow.Cells.Add(vTCell)

                    vTCell = New TableCell
                    vTCell.Text = Format(vValorLucr, "#,##0.00")
                    vTCell.Style.Add("text-align", "right")
                    vTRow.Cells.Add(vTCell)

                    vTable.Rows.Add(vTRow)


                    ' Advancing past the last row sets vEofSeg, which ends both the inner and the
                    ' outer loop.
                    If vBdSys.Read() Then vEofSeg = False Else vEofSeg = True
                Loop

                'Print Total
                vTRow = New TableRow
                vTRow.Attributes.Add("class", "tdTotProf")

                vTCell = New TableCell
                vTCell.Text = "Total"
                vTCell.Style.Add("text-align", "left")
                vTRow.Cells.Add(vTCell)

                vTCell = New TableCell
                vTCell.Text = ""
                vTCell.Style.Add("text-align", "center")
                vTRow.Cells.Add(vTCell)

                vTCell = New TableCell
                vTCell.Text = ""
                vTCell.Style.Add("text-align", "right")
                vTRow.Cells.Add(vTCell)

                vTCell = New TableCell
                ' The group total is the sum of the net SumValor_Tot values of the group's rows.
                ' Returns can lower it, or make it negative.
                vTCell.Text = Format(vValorTot, "#,##0.00")
                vTCell.Style.Add("text-align", "right")
                vTRow.Cells.Add(vTCell)

                vTable.Rows.Add(vTRow)

                'Final
                vConteudo.Controls.Add(vTable)
                Content_scroll.Controls.Add(vConteudo)

            Loop

            ' Only the reader is closed here. The connection belongs to mSubCarregaTela, which
            ' closes it after this method returns.
            vBdSys.Close()
        End If


    End Sub


End Class
