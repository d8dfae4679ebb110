''' <summary>
''' Builds a printable report of nonzero HICAIXINHA values for the current salon over a date range
''' taken from the query string, joined to HIMVCORP and HICDFUNC. Page_Load checks the session first
''' and builds the report only on postbacks; Timer1 is enabled only on the first request.
''' mSubCarregaTela opens the database from session credentials and hands the connection to
''' gSubImprimeComiss. gSubImprimeComiss reads rows sorted by CODFUNC and appends one DIV per
''' professional to Content_scroll, each holding a table with a header row, detail rows and a total
''' row.
''' </summary>
Public Class frmListaCaixinha_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' An empty gsUserID means no logged-in user, so nothing else on the page runs. The two
        ' messages are left in the session for the next page to show.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"

            ' The script sets the parent window's location, so when this page is hosted in a frame
            ' the whole window goes to the error page, not just the frame.
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")

            Exit Sub
        End If

        ' The report is built only on postbacks. The first GET renders the page with Timer1
        ' enabled and no data.
        If IsPostBack Then
            Call mSubCarregaTela()
        End If
        Timer1.Enabled = Not IsPostBack


    End Sub

    Private Sub mSubCarregaTela()
        Dim lFunReturn As Boolean
        Dim lDbSys As New SqlClient.SqlConnection()

        ' Credentials come from the session. The connection is closed whenever it was opened.
        lFunReturn = gSubAbreDatabase(Session("UserDB"), Session("Password"), lDbSys)

        If lFunReturn = True Then
            Try
                Call gSubImprimeComiss(lDbSys)
                PnlContent2.Visible = True
            Finally
                lDbSys.Close()
            End Try
        Else
            ' On a failed open, the error panel shows gsErro and the content panel stays hidden.
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If
    End Sub

    ''' <summary>
    ''' Writes the header from the raw query-string dates, then turns them into the string form used
    ''' in the query. It groups the sorted rows by professional into tables added to Content_scroll.
    ''' </summary>
    Sub gSubImprimeComiss(ByVal vDbSys As SqlClient.SqlConnection)
        Dim lDataset As SqlClient.SqlDataReader = Nothing
        Dim lTable As New Web.UI.WebControls.Table()
        Dim lCell As New Web.UI.WebControls.TableCell()
        Dim lCodProfis As Integer
        Dim lTotalProfis As Decimal = 0

        Dim lDataInic As String
        Dim lDataFim As String
        Dim lHeaderText As String = ""
        Dim Div As New Web.UI.HtmlControls.HtmlGenericControl("DIV")

        Dim lngLinha As Integer
        Dim tr As New Web.UI.WebControls.TableRow()

        Dim lcSql As String
        Dim lLine As Integer

        ' DataDe and DataAte are expected as dd/MM/yyyy. The Mid calls below read fixed positions
        ' and do no other checking.
        lDataInic = Request.QueryString("DataDe")
        lDataFim = Request.QueryString("DataAte")

        lHeaderText = "Relação de Gorjetas: Período de " & lDataInic & " até " & lDataFim

        header_print.InnerText = lHeaderText

        ' Reorders dd/MM/yyyy into yyyyMMdd: characters 7-10, then 4-5, then 1-2. For example,
        ' "DD/MM/YYYY" becomes "YYYYMMDD", so string comparison against HIMVCORP.DATA follows
        ' calendar order.
        lDataInic = Mid(lDataInic, 7, 4) & Mid(lDataInic, 4, 2) & Mid(lDataInic, 1, 2)
        lDataFim = Mid(lDataFim, 7, 4) & Mid(lDataFim, 4, 2) & Mid(lDataFim, 1, 2)

        lcSql = ""
        lcSql = lcSql & "SELECT "
        lcSql = lcSql & "     HICAIXINHA.CODIGO, "
        lcSql = lcSql & "     HICAIXINHA.VALOR, "
        lcSql = lcSql & "     HICAIXINHA.CODFUNC, "
        lcSql = lcSql & "     HICDFUNC.ABREV, "
        lcSql = lcSql & "     HIMVCORP.NOME_CLIEN, "
        lcSql = lcSql & "     HIMVCORP.DATA "
        lcSql = lcSql & "FROM "
        lcSql = lcSql & "    ("
        lcSql = lcSql & "     HICAIXINHA "
        lcSql = lcSql & "         LEFT JOIN HIMVCORP "
        lcSql = lcSql & "         ON  HIMVCORP.CODIGO = HICAIXINHA.CODIGO AND "
        lcSql = lcSql & "             HIMVCORP.SALAO = HICAIXINHA.SALAO "
        lcSql = lcSql & "    )"
        lcSql = lcSql & "             LEFT JOIN HICDFUNC "
        lcSql = lcSql & "             ON HICDFUNC.CODIGO = HICAIXINHA.CODFUNC AND "
        lcSql = lcSql & "             HICDFUNC.SALAO = HICaixinha.SALAO  "
        ' The filters test HIMVCORP columns, so HICAIXINHA rows with no matching HIMVCORP row are
        ' dropped even though the join is LEFT. Quotes are doubled in each embedded value.
        lcSql = lcSql & "WHERE "
        lcSql = lcSql & "     HIMVCORP.SALAO = '" & Replace(gSalaoCorr, "'", "''") & "' AND  "
        lcSql = lcSql & "     HIMVCORP.DATA >= '" & Replace(lDataInic, "'", "''") & "' AND "
        lcSql = lcSql & "     HIMVCORP.DATA <= '" & Replace(lDataFim, "'", "''") & "' AND "
        lcSql = lcSql & "     COALESCE(HICAIXINHA.VALOR,0) <> 0 "
        ' Sorting by CODFUNC first is what lets the loops below treat each run of equal CODFUNC
        ' values as one professional's block.
        lcSql = lcSql & "ORDER BY "
        lcSql = lcSql & "     HICAIXINHA.CODFUNC, "
        lcSql = lcSql & "     HICDFUNC.ABREV, "
        lcSql = lcSql & "     HIMVCORP.CODIGO "

        lLine = 0

        If gSubOpenDynaset(vDbSys, lcSql, lDataset) = True Then

            ' Read-ahead pattern: the first row is fetched before the loops. After that, each loop
            ' iteration starts with the reader already on an unprocessed row.
            Dim lEof As Boolean = True

            If (lDataset.Read()) Then
                lEof = False
            Else
                lEof = True
            End If

            ' One outer pass per professional. The inner loop stops with the reader already on the
            ' next professional's first row, so this loop must not call Read again.
            Do While Not lEof

                lCodProfis = gFunMostra(lDataset, "CodFunc", "")

                ' A fresh DIV with class PageBreak and a fresh table are made for each
                ' professional, giving each block its own printed page section.
                Div = New Web.UI.HtmlControls.HtmlGenericControl("DIV")
                Div.Attributes.Add("class", "PageBreak")

                lTable = New Web.UI.WebControls.Table()
                lTable.CssClass = "tblDetalhe"
                lTable.CellPadding = 0
                lTable.CellSpacing = 0
                lTable.Width = Web.UI.WebControls.Unit.Percentage(100)
                lTable.BorderWidth = Web.UI.WebControls.Unit.Pixel(0)
                lTable.HorizontalAlign = Web.UI.WebControls.HorizontalAlign.Center

                Dim Trh As New Web.UI.WebControls.TableRow()
                Trh.TableSection = Web.UI.WebControls.TableRowSection.TableHeader

                Dim Thc As Web.UI.WebControls.TableCell

                Thc = New Web.UI.WebControls.TableCell()
                Thc.Attributes.Add("class", "tblDetCab tbCenter")
                Thc.Style.Add("width", Trim(CStr(96)) & "px")
                Thc.Text = "Data"
                Trh.Cells.Add(Thc)

                Thc = New Web.UI.WebControls.TableCell()
                Thc.Attributes.Add("class", "tblDetCab tbCenter")
                Thc.Style.Add("width", Trim(CStr(96)) & "px")
                Thc.Text = "Comanda"
                Trh.Cells.Add(Thc)

                Thc = New Web.UI.WebControls.TableCell()
                Thc.Attributes.Add("class", "tblDetCab tbCenter")
                Thc.Style.Add("width", Trim(CStr(360)) & "px")
                Thc.Text = "Cliente"
                Trh.Cells.Add(Thc)

                Thc = New Web.UI.WebControls.TableCell()
                Thc.Attributes.Add("class", "tblDetCab tbCenter")
                Thc.Style.Add("width", Trim(CStr(96)) & "px")
                Thc.Text = "Valor"
                Trh.Cells.Add(Thc)

                lTable.Rows.Add(Trh)

                tr = New Web.UI.WebControls.TableRow()

                tr.Attributes.Add("class", "tdHeadProf")

                lCell = New Web.UI.WebControls.TableCell()
                lCell.Text = "Profissional: " + Server.HtmlEncode(gFunMostra(lDataset, "CODFUNC", "")) + "-" + Server.HtmlEncode(gFunMostra(lDataset, "Abrev", ""))
                lCell.ColumnSpan = 4
                lCell.Style.Add("text-align", "left")
                tr.Cells.Add(lCell)

                lTable.Rows.Add(tr)

                lTotalProfis = 0
                lngLinha = 0

                ' Consumes rows until CODFUNC differs from lCodProfis or the reader is exhausted,
                ' adding each Valor to the running total.
                Do While Not lEof
                    If lCodProfis <> gFunMostra(lDataset, "CodFunc", "") Then
                        Exit Do
                    End If

                    lTotalProfis = lTotalProfis + gFunMostra(lDataset, "Valor", 0)

                    tr = New Web.UI.WebControls.TableRow()
                    tr.Attributes.Add("class", "tdDetTd")
                    ' Alternates the tipo attribute: the first row of each block gets 1, the
                    ' second 2, the third 1, and so on, since lngLinha restarts at 0 per
                    ' professional.
                    If lngLinha Mod 2 = 0 Then
                        tr.Attributes.Add("tipo", "1")
                    Else
                        tr.Attributes.Add("tipo", "2")
                    End If
                    lngLinha = lngLinha + 1

                    lCell = New Web.UI.WebControls.TableCell()
                    lCell.Text = Format(gFunMostra(lDataset, "Data", ""), "dd/MM/yyyy")
                    lCell.Style.Add("text-align", "left")
                    tr.Cells.Add(lCell)

                    lCell = New Web.UI.WebControls.TableCell()
                    lCell.Text = Server.HtmlEncode(gFunMostra(lDataset, "CODIGO", ""))
                    lCell.Style.Add("text-align", "left")
                    tr.Cells.Add(lCell)

                    lCell = New Web.UI.WebControls.TableCell()
                    lCell.Text = Server.HtmlEncode(gFunMostra(lDataset, "NOME_CLIEN", ""))
                    lCell.Style.Add("text-align", "left")
                    tr.Cells.Add(lCell)

                    lCell = New Web.UI.WebControls.TableCell()
                    lCell.Text = Format(gFunMostra(lDataset, "Valor", 0), "#,##0.00")
                    lCell.Style.Add("text-align", "right")
                    tr.Cells.Add(lCell)

                    lTable.Rows.Add(tr)

                    ' Advancing here is the only place the reader moves after the first Read. When
                    ' it returns False, both loops end.
                    If lDataset.Read Then
                        lEof = False
                    Else
                        lEof = True
                    End If

                Loop

                ' The TOTAL label spans the first three columns, so the sum lines up under the
                ' Valor column.
                tr = New Web.UI.WebControls.TableRow()

                tr.Attributes.Add("class", "tdTotProf")

                lCell = New Web.UI.WebControls.TableCell()
                lCell.Text = "TOTAL"
                lCell.ColumnSpan = 3
                lCell.Style.Add("text-align", "left")
                tr.Cells.Add(lCell)

                lCell = New Web.UI.WebControls.TableCell()
                lCell.Text = Format(lTotalProfis, "#,##0.00")
                lCell.Style.Add("text-align", "right")
                tr.Cells.Add(lCell)

                lTable.Rows.Add(tr)

                Div.Controls.Add(lTable)
                ' Blocks are appended in reader order, so professionals appear sorted by CODFUNC.
                Content_scroll.Controls.Add(Div)

            Loop
            lDataset.Close()
        End If

    End Sub
End Class
