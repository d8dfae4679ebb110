' Lists clients with unpaid pending entries, one row per client, with the largest outstanding
' amount first. Page_Load sends the parent window to the error page when the session has no user,
' and on postback calls mSubCarregaTela. mSubCarregaTela opens the user database, writes a
' five-column header, runs one grouped query and appends a row per client to sprDetalhe. When the
' open fails, only the error panel is shown.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports modDB
Imports System.Web.Hosting.HostingEnvironment
Imports modSalao


Partial Class frmListaCliPend_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' An empty user id sends the parent window to the error page, leaving the message and
        ' return URL in session for that page to display.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            'Atributo OnLoad para não exibir tela inicial por traz do Popup
            Exit Sub
        End If

        ' Data is loaded only on postback. Timer1 is enabled on the first request and disabled on
        ' every later one.
        If IsPostBack Then

            mSubCarregaTela()

        End If

        Timer1.Enabled = Not IsPostBack

    End Sub

    'Faz as operações necessárias para carregar a página
    Private Sub mSubCarregaTela()

        Dim db As New SqlConnection

        ' db must be open for the reader below. When opening fails, gsErro is displayed instead.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            Dim dbSistema As SqlDataReader = Nothing
            Dim sqlCell As TableCell
            Dim sqlLinha As TableRow
            Dim contador As Integer
            Dim sqlstr As String = ""
            Dim sqlCol As TableCell
            Dim sqlL As TableRow

            Dim vTotPend As Decimal = 0

            '==============================================================
            'Parte que preencher o sprDetalhe
            sqlLinha = New TableRow()
            sqlCell = New TableCell()

            sqlL = New TableRow()
            ' Header row whose five columns match the five cells added for each client.
            sqlL.TableSection = TableRowSection.TableHeader

            sqlCol = New TableCell()
            sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
            sqlCol.Style.Add("width", Trim(96) & "px")
            sqlCol.Text = "Codigo"
            sqlL.Cells.Add(sqlCol)

            sqlCol = New TableCell()
            sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
            sqlCol.Style.Add("width", Trim(360) & "px")
            sqlCol.Text = "Cliente"
            sqlL.Cells.Add(sqlCol)

            sqlCol = New TableCell()
            sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
            sqlCol.Style.Add("width", Trim(180) & "px")
            sqlCol.Text = "Telefone"
            sqlL.Cells.Add(sqlCol)

            sqlCol = New TableCell()
            sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
            sqlCol.Style.Add("width", Trim(96) & "px")
            sqlCol.Text = "Data"
            sqlL.Cells.Add(sqlCol)

            'Coluna de Valor"
            sqlCol = New TableCell()
            sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
            sqlCol.Style.Add("width", Trim(96) & "px")
            sqlCol.Text = "Valor"
            sqlL.Cells.Add(sqlCol)

            sprDetalhe.Rows.Add(sqlL)
            '==============================================================

            sqlstr = ""

            ' Rows are grouped by client code: MAX picks a name and phone per group, SUM gives the
            ' outstanding total and MIN the oldest pending date. For example, entries of 50 and 30
            ' for one client yield a single row showing 80.00 and the earlier date.
            sqlstr += "SELECT  "
            sqlstr += "   StCliente.CodCLi, "
            sqlstr += "   MAX(StCliente.NomCli) AS NomCli, "
            sqlstr += "   MAX(StCliente.NumTel) AS NumTel, "
            sqlstr += "   SUM(HIMVPAGT.VALOR) AS Valor ,  "
            sqlstr += "   MIN(HIMVPAGT.DATA) AS DATA  "

            sqlstr += "FROM  "
            sqlstr += "   HIMVPAGT  "
            ' The left join keeps pending entries whose code has no StCliente record. All such
            ' entries fall into one group with a null code, name and phone.
            sqlstr += "   LEFT JOIN StCliente "
            sqlstr += "     ON StCliente.CodCLi = HIMVPAGT.CodCli "

            sqlstr += "WHERE   "
            ' Only PEND entries with no CodDocPag count as outstanding.
            sqlstr += "   TIPO = 'PEND' AND  "
            sqlstr += "   CodDocPag IS NULL  "

            sqlstr += "GROUP BY  "
            sqlstr += "   StCliente.CodCLi "

            sqlstr += "ORDER BY  "
            ' Descending total puts the client owing the most first.
            sqlstr += "   SUM(HIMVPAGT.VALOR) DESC     "


            contador = 0

            If gSubOpenDynaset(db, sqlstr, dbSistema) Then

                While dbSistema.Read

                    sqlLinha = New TableRow()
                    sqlLinha.Attributes.Add("class", "tdDetElradex")
                    contador += 1

                    '==============================================================
                    sqlCell = New TableCell()
                    sqlCell.Text = Server.HtmlEncode(gFunMostra(dbSistema, "CodCli", ""))
                    sqlCell.Style.Add("text-align", "left")
                    sqlLinha.Cells.Add(sqlCell)

                    sqlCell = New TableCell()
                    sqlCell.Text = Server.HtmlEncode(gFunMostra(dbSistema, "NomCli", ""))
                    sqlCell.Style.Add("text-align", "left")
                    sqlLinha.Cells.Add(sqlCell)

                    sqlCell = New TableCell()
                    sqlCell.Text = Server.HtmlEncode(gFunMostra(dbSistema, "NumTel", ""))
                    sqlCell.Style.Add("text-align", "left")
                    sqlLinha.Cells.Add(sqlCell)

                    sqlCell = New TableCell()
                    ' The date uses a two-digit year, unlike the four-digit year in the cheque
                    ' list.
                    sqlCell.Text = Format(gFunMostra(dbSistema, "DATA", 0), "dd/MM/yy")
                    sqlCell.Style.Add("text-align", "center")
                    sqlLinha.Cells.Add(sqlCell)

                    sqlCell = New TableCell()
                    ' Formatted with thousands grouping and two decimals, e.g. 1234.5 becomes
                    ' 1,234.50 in the current culture's separators.
                    sqlCell.Text = Format(gFunMostra(dbSistema, "Valor", 0), "#,##0.00")
                    sqlCell.Style.Add("text-align", "right")
                    sqlLinha.Cells.Add(sqlCell)

                    sprDetalhe.Rows.Add(sqlLinha)
                    '==============================================================

                End While

                ' The reader is closed before db.Close further down, which releases the
                ' connection.
                dbSistema.Close()

            End If

            PnlContent2.Visible = True

            db.Close()
        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If


    End Sub

End Class
