' Builds a printable product list grouped by family, in one of three layouts chosen by the Tipo
' query-string value: customer price, professional price, or stock quantities per variation.
' Page_Load turns away requests with no session user, loads nothing on the first request, and on
' postback opens the session's database and passes the connection to gSubImprimeComiss. That
' method writes the title, adds a header row to sprDetalhe, builds the matching SQL, then walks
' the reader once, adding a family title row each time the family text changes, followed by that
' family's item rows.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class frmListaProd_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session with no user ID sends the whole enclosing window to the error page, leaving
        ' the message and return URL in Session for that page to read; under late-bound string
        ' comparison a missing session value also equals "", so it takes this path too.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If

        ' Data is loaded only on postback; the first request just renders the page with Timer1
        ' enabled, and every postback disables the timer, so the list is built on the postback
        ' that follows.
        If IsPostBack Then
            Call mSubCarregaTela()
        End If
        Timer1.Enabled = IIf(Not IsPostBack, True, False)

    End Sub

    ''' <summary>
    ''' Opens a connection with the credentials kept in Session, fills the grid and shows the
    ''' content panel; if the open fails, the error panel shows the text left in gsErro instead.
    ''' </summary>
    Private Sub mSubCarregaTela()

        Dim vDb_Cab As New SqlConnection

        'Abre data-base
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), vDb_Cab) Then
            Call gSubImprimeComiss(vDb_Cab)
            PnlContent2.Visible = True
            vDb_Cab.Close()
        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If

    End Sub

    ''' <summary>
    ''' Fills sprDetalhe from the database. The result set must be ordered by family first, because
    ''' rows are grouped by comparing each row's family text with the current one, not by any key.
    ''' </summary>
    Public Sub gSubImprimeComiss(ByVal vDbSys As SqlConnection)

        Dim xTb As SqlDataReader = Nothing
        Dim xCell As TableCell
        Dim strSql As String
        Dim i As Integer
        Dim strFam As String = ""
        Dim strTitTela As String = ""
        Dim vTipo As Integer
        Dim LinhaTitulo As TableRow

        ' Val turns a missing or non-numeric Tipo into 0, so the customer-price layout is the
        ' default. Values 2 and 3 both mean stock; any other value, such as 4, leaves the title
        ' empty but still gets the stock columns and query, because every test below singles out
        ' only 0 and 1.
        vTipo = Val(Request.QueryString("Tipo"))
        strFam = ""
        strTitTela = ""
        LinhaTitulo = New TableRow
        xCell = New TableCell

        Select Case vTipo
            Case 0
                strTitTela = "Lista de Produtos (Cliente)"
            Case 1
                strTitTela = "Lista de Produtos (Profissional)"
            Case 2, 3
                strTitTela = "Lista de Produtos (Estoque)"
        End Select

        header_print.InnerText = strTitTela

        ' Prepara o Cabecalho da Grid conforme o Tipo
        Dim LinhaCabec As New TableRow
        LinhaCabec.TableSection = TableRowSection.TableHeader

        ' Four header columns for the price layouts and five for stock; the family title rows
        ' below use ColumnSpan 4 or 5 to match these counts.
        If vTipo = 0 Or vTipo = 1 Then

            Dim NewCol As New TableCell
            NewCol.Attributes.Add("class", "tblDetCab tbCenter")
            NewCol.Style.Add("width", Trim(120) & "px")
            NewCol.Text = "Código"
            LinhaCabec.Cells.Add(NewCol)

            NewCol = New TableCell
            NewCol.Attributes.Add("class", "tblDetCab tbCenter")
            NewCol.Style.Add("width", Trim(360) & "px")
            NewCol.Text = "Descrição"
            LinhaCabec.Cells.Add(NewCol)

            NewCol = New TableCell
            NewCol.Attributes.Add("class", "tblDetCab tbCenter")
            NewCol.Style.Add("width", Trim(48) & "px")
            NewCol.Text = "UN"
            LinhaCabec.Cells.Add(NewCol)

            NewCol = New TableCell
            NewCol.Attributes.Add("class", "tblDetCab tbCenter")
            NewCol.Style.Add("width", Trim(96) & "px")
            NewCol.Text = "Valor"
            LinhaCabec.Cells.Add(NewCol)

            sprDetalhe.Rows.Add(LinhaCabec)

        Else

            Dim NewCol As New TableCell
            NewCol.Attributes.Add("class", "tblDetCab tbCenter")
            NewCol.Style.Add("width", Trim(120) & "px")
            NewCol.Text = "Código"
            LinhaCabec.Cells.Add(NewCol)

            NewCol = New TableCell
            NewCol.Attributes.Add("class", "tblDetCab tbCenter")
            NewCol.Style.Add("width", Trim(360) & "px")
            NewCol.Text = "Descrição"
            LinhaCabec.Cells.Add(NewCol)

            NewCol = New TableCell
            NewCol.Attributes.Add("class", "tblDetCab tbCenter")
            NewCol.Style.Add("width", Trim(144) & "px")
            NewCol.Text = "Cod.Barra"
            LinhaCabec.Cells.Add(NewCol)

            NewCol = New TableCell
            NewCol.Attributes.Add("class", "tblDetCab tbCenter")
            NewCol.Style.Add("width", Trim(144) & "px")
            NewCol.Text = "Variacao"
            LinhaCabec.Cells.Add(NewCol)

            NewCol = New TableCell
            NewCol.Attributes.Add("class", "tblDetCab tbCenter")
            NewCol.Style.Add("width", Trim(96) & "px")
            NewCol.Text = "Qtde"
            LinhaCabec.Cells.Add(NewCol)

            sprDetalhe.Rows.Add(LinhaCabec)

        End If

        If vTipo = 0 Or vTipo = 1 Then
            strSql = ""
            strSql &= "SELECT "
            strSql &= "    StFamilia.Descricao as DesFam, "
            ' When gParCodMatInt is nonzero the internal code is shown instead, aliased as CodPrd
            ' so the row code reads the same column name either way.
            If gParCodMatInt <> 0 Then
                strSql &= "    StCadPro.CodInt as CodPrd, "
            Else
                strSql &= "    StCadPro.CodPrd, "
            End If
            strSql &= "    StCadPro.Descricao, "
            strSql &= "    StCadPro.UN, "
            ' Both prices are selected; the cell code shows Preco_Vend for Tipo 0 and Preco_Func
            ' for Tipo 1.
            strSql &= "    StCadPro.Preco_Func, "
            strSql &= "    StCadPro.Preco_Vend "
            strSql &= "FROM "
            strSql &= "   StCadPro "
            strSql &= "   LEFT JOIN StFamilia "
            strSql &= "     ON StFamilia.CodFam = StCadPro.CodFam  "
            strSql &= "ORDER BY "
            strSql &= "   StFamilia.Descricao, "
            strSql &= "   StCadPro.Descricao "
        Else
            strSql = ""
            strSql &= "SELECT "
            strSql &= "  StFamilia.Descricao as DesFam, "
            strSql &= "  StTabQtde.SeqEmp, "
            strSql &= "  StTabQtde.SeqLoj, "
            If gParCodMatInt <> 0 Then
                strSql &= "    StCadPro.CodInt as CodPrd, "
            Else
                strSql &= "    StCadPro.CodPrd, "
            End If
            strSql &= "  StTabQtde.CodVar, "
            strSql &= "  StCadPro.Descricao, "
            strSql &= "  StTabQtde.DesVar, "
            strSql &= "  StTabQtde.Qtde "
            strSql &= "FROM "
            strSql &= "   StCadPro "
            ' The left join gives one row per matching StTabQtde record, and a product with no
            ' such record still appears once with empty variation and quantity.
            strSql &= "   LEFT JOIN StTabQtde "
            strSql &= "     ON StTabQtde.CodPrd = StCadPro.CodPrd "
            strSql &= "   LEFT JOIN StFamilia "
            strSql &= "     ON StFamilia.CodFam = StCadPro.CodFam  "
            strSql &= "ORDER BY "
            strSql &= "   StFamilia.Descricao, "
            ' Within a family, stock rows are ordered by the same code column that is displayed,
            ' so the records of one product stay together.
            If gParCodMatInt <> 0 Then
                strSql &= "   StCadPro.CodInt "
            Else
                strSql &= "   StCadPro.CodPrd "
            End If
        End If

        ' Carrega Registros de Produtos
        i = 0
        If gSubOpenDynaset(vDbSys, strSql, xTb) Then
            Dim vLastRecord As Boolean = True
            ' vLastRecord stays false while the reader sits on a row not yet shown; an empty
            ' result skips both loops and leaves only the header row.
            If xTb.Read() Then
                vLastRecord = False
            Else
                vLastRecord = True
            End If
            ' Each pass of the outer loop starts one family group. Example: families A, A, B give
            ' a title for A, rows with tipo 1 and 2, then a title for B and a row with tipo 1,
            ' since i restarts at 0 for each family.
            While Not vLastRecord
                strFam = gFunMostra(xTb, "DesFam", "")

                LinhaTitulo = New TableRow()
                LinhaTitulo.Attributes.Add("class", "tdHeadProf")
                xCell = New TableCell
                xCell.Text = "Família : " & strFam
                If vTipo = 0 Or vTipo = 1 Then
                    xCell.ColumnSpan = 4
                Else
                    xCell.ColumnSpan = 5
                End If
                xCell.Style.Add("text-align", "left")
                Call LinhaTitulo.Cells.Add(xCell)
                sprDetalhe.Rows.Add(LinhaTitulo)


                i = 0
                While Not vLastRecord
                    ' Leaving the inner loop without reading keeps the current row, so the outer
                    ' loop opens the next family with it.
                    If strFam <> gFunMostra(xTb, "DesFam", "") Then Exit While

                    LinhaTitulo = New TableRow
                    LinhaTitulo.Attributes.Add("class", "tdDetTd")
                    ' tipo alternates 1, 2, 1, ... to mark alternate rows within a family.
                    If i Mod 2 = 0 Then
                        LinhaTitulo.Attributes.Add("tipo", "1")
                    Else
                        LinhaTitulo.Attributes.Add("tipo", "2")
                    End If
                    i = i + 1

                    If vTipo = 0 Or vTipo = 1 Then

                        xCell = New TableCell
                        xCell.Text = gFunMostra(xTb, "CodPrd", "")
                        xCell.Style.Add("text-align", "left")
                        LinhaTitulo.Cells.Add(xCell)

                        xCell = New TableCell
                        xCell.Text = gFunMostra(xTb, "Descricao", "")
                        xCell.Style.Add("text-align", "left")
                        LinhaTitulo.Cells.Add(xCell)

                        xCell = New TableCell
                        xCell.Text = gFunMostra(xTb, "UN", "")
                        xCell.Style.Add("text-align", "center")
                        LinhaTitulo.Cells.Add(xCell)

                        xCell = New TableCell
                        If vTipo = 0 Then
                            ' Prices are formatted with digit grouping and two decimals, so 1234.5
                            ' becomes 1,234.50, using the separators of the current culture.
                            xCell.Text = Format(gFunMostra(xTb, "Preco_Vend", 0), "#,##0.00")
                        Else
                            xCell.Text = Format(gFunMostra(xTb, "Preco_Func", 0), "#,##0.00")
                        End If
                        xCell.Style.Add("text-align", "right")
                        LinhaTitulo.Cells.Add(xCell)
                    Else
                        xCell = New TableCell
                        xCell.Text = gFunMostra(xTb, "CodPrd", "")
                        xCell.Style.Add("text-align", "left")
                        LinhaTitulo.Cells.Add(xCell)

                        xCell = New TableCell
                        xCell.Text = gFunMostra(xTb, "DESCRICAO", "")
                        xCell.Style.Add("text-align", "left")
                        LinhaTitulo.Cells.Add(xCell)

                        ' This empty cell sits under the Cod.Barra heading so the variation and
                        ' quantity cells line up with the five-column header.
                        xCell = New TableCell
                        LinhaTitulo.Cells.Add(xCell)

                        xCell = New TableCell
                        xCell.Text = gFunMostra(xTb, "DesVar", "")
                        xCell.Style.Add("text-align", "left")
                        LinhaTitulo.Cells.Add(xCell)

                        xCell = New TableCell
                        ' Format "0" shows the quantity with no decimal places.
                        xCell.Text = Format(gFunMostra(xTb, "Qtde", ""), "0")
                        xCell.Style.Add("text-align", "right")
                        LinhaTitulo.Cells.Add(xCell)

                    End If
                    sprDetalhe.Rows.Add(LinhaTitulo)
                    ' A failed Read sets vLastRecord, which ends the inner loop and then the outer
                    ' one after the last row.
                    If xTb.Read() Then
                        vLastRecord = False
                    Else
                        vLastRecord = True
                    End If
                End While
            End While

            ' The reader is closed here, before mSubCarregaTela closes the connection it was read
            ' from.
            xTb.Close()
        End If


    End Sub

End Class
