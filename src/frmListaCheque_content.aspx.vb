' Builds a printable list of cheque payments for the current salon within a date range taken from
' the query string. Page_Load checks the session and, only on postback, calls mSubCarregaTela.
' That method opens the user's database and passes the connection to gSubImprimeComiss.
' gSubImprimeComiss writes the heading and a header row into sprDetalhe, runs one query, and
' appends a row per cheque, an optional observation row, and a final total row with count and sum.
' The connection is closed by mSubCarregaTela only after the table is built.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports modDB
Imports System.Web.Hosting.HostingEnvironment
Imports modSalao


Partial Class frmListaCheque_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' An empty user id in session means the session expired or was never set. The message and
        ' return URL are left in session for the error page, and the parent window is redirected
        ' so the error shows outside the popup.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            'Atributo OnLoad para não exibir tela inicial por traz do Popup
            Exit Sub
        End If

        ' The report is built only on postback. On the first request nothing is queried and Timer1
        ' is enabled, while every postback disables it.
        If IsPostBack Then
            mSubCarregaTela()
        End If
        Timer1.Enabled = Not IsPostBack
    End Sub

    'Faz as operações necessárias para carregar a página
    Private Sub mSubCarregaTela()

        Dim db As New SqlConnection

        ' When opening fails, the error panel shows gsErro and no report is built.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            gSubImprimeComiss(db)

            PnlContent2.Visible = True

            ' Closed only after gSubImprimeComiss returns, because the reader it uses depends on
            ' this open connection.
            db.Close()

        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If

    End Sub


    ''' <summary>
    ''' Fills sprDetalhe using vDbSys, which must already be open. DataDe and DataAte are expected
    ''' in the query string as dd/MM/yyyy.
    ''' </summary>
    Public Sub gSubImprimeComiss(ByVal vDbSys As SqlConnection)

        Dim dbSys As SqlDataReader = Nothing
        Dim sqlCell As TableCell
        Dim DataDe As String
        Dim DataAte As String

        Dim wfSalao As String

        Dim TotGer As Integer = 0

        Dim sqlLinha As TableRow
        Dim contador As Integer
        Dim sqlstr As String
        Dim sqlCol As TableCell
        Dim sqlL As TableRow

        Dim tVlrPagtoCheq As Decimal = 0

        'Parte de Levantamento do Rodapé Valores
        DataDe = Request.QueryString("DataDe")
        DataAte = Request.QueryString("DataAte")

        wfSalao = ""

        sqlLinha = New TableRow()
        sqlCell = New TableCell()

        ' The heading shows the dates exactly as received, before they are reordered for the
        ' query.
        wfSalao = "Relação de Cheques: Período de " + DataDe + " até " + DataAte
        header_print.InnerText = wfSalao

        ' Reorders dd/MM/yyyy into yyyyMMdd by character position: characters 7-10 give the year,
        ' 4-5 the month and 1-2 the day. Input in any other layout produces a scrambled string
        ' that the query still receives.
        DataDe = Mid(DataDe, 7, 4) + Mid(DataDe, 4, 2) + Mid(DataDe, 1, 2)
        DataAte = Mid(DataAte, 7, 4) + Mid(DataAte, 4, 2) + Mid(DataAte, 1, 2)
        '==============================================================


        '==============================================================
        'Parte que preencher o sprDetalhe
        sqlL = New TableRow()
        ' Marking the row as a header section makes it render in the table head rather than among
        ' the data rows.
        sqlL.TableSection = TableRowSection.TableHeader

        sqlCol = New TableCell()
        sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
        sqlCol.Style.Add("width", Trim(96) & "px")
        sqlCol.Text = "Data"
        sqlL.Cells.Add(sqlCol)

        sqlCol = New TableCell()
        sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
        sqlCol.Style.Add("width", Trim(96) & "px")
        sqlCol.Text = "Banco"
        sqlL.Cells.Add(sqlCol)

        sqlCol = New TableCell()
        sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
        sqlCol.Style.Add("width", Trim(96) & "px")
        sqlCol.Text = "Cheque"
        sqlL.Cells.Add(sqlCol)

        sqlCol = New TableCell()
        sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
        ' These five header cells fix the column count. The total row (4 spanned + 1) and each
        ' observation row (1 + 4 spanned) also add up to five.
        sqlCol.Style.Add("width", Trim(360) & "px")
        sqlCol.Text = "Cliente"
        sqlL.Cells.Add(sqlCol)

        'Coluna de Valor"
        sqlCol = New TableCell()
        sqlCol.Attributes.Add("class", "tblDetCab tbCenter")
        sqlCol.Style.Add("width", Trim(96) & "px")
        sqlCol.Text = "Valor"
        sqlL.Cells.Add(sqlCol)

        sprDetalhe.Rows.Add(sqlL)


        sqlstr = ""

        sqlstr = ""

        sqlstr += "SELECT "
        sqlstr += "   HIMVPAGT.DATAREC AS DATA, "
        sqlstr += "   HIMVPAGT.BANCO, "
        sqlstr += "   HIMVPAGT.CHEQUE AS NO_CHEQUE, "
        sqlstr += "   HIMVCORP.COD_CLI, "
        sqlstr += "   CASE "
        ' CH_NOME takes precedence over NOME_CLIEN whenever it is neither null nor empty.
        sqlstr += "      WHEN COALESCE(HIMVCORP.CH_NOME,'') <> '' THEN HIMVCORP.CH_NOME "
        sqlstr += "      ELSE HIMVCORP.NOME_CLIEN "
        sqlstr += "   END AS NOME_CLIEN, "
        sqlstr += "   HIMVCORP.CH_OBS, "
        ' The value falls back from ValorMult to Valor to 0, so a row with both null adds zero to
        ' the total.
        sqlstr += "   COALESCE( HIMVPAGT.ValorMult, HIMVPAGT.Valor, 0 ) AS VlrPagCheq, "
        sqlstr += "   HISALAO.ABREV  "

        sqlstr += "FROM "
        sqlstr += "   HIMVPAGT "
        sqlstr += "   LEFT JOIN HIMVCORP "
        sqlstr += "      ON HIMVCORP.SALAO   = HIMVPAGT.SALAO   AND  "
        sqlstr += "         HIMVCORP.CODIGO  = HIMVPAGT.CODIGO   "
        sqlstr += "   LEFT JOIN HISALAO "
        sqlstr += "      ON HISALAO.CODIGO   = HIMVCORP.SALAO   "
        sqlstr += "WHERE "
        ' Only rows of the current salon, of type CHEQ, and with no COD_PAG are listed.
        sqlstr += "     HIMVPAGT.SALAO='" & gSalaoCorr & "' AND "
        sqlstr += "   HIMVPAGT.TIPO    = 'CHEQ' AND "
        ' Both bounds are inclusive and compared as yyyyMMdd strings. Single quotes are doubled so
        ' that a quote in the query string cannot end the literal.
        sqlstr += "   HIMVPAGT.DATAREC >='" & Replace(DataDe, "'", "''") & "'  AND "
        sqlstr += "   HIMVPAGT.DATAREC <='" & Replace(DataAte, "'", "''") & "' AND "
        sqlstr += "   HIMVPAGT.COD_PAG IS NULL "
        ' Sorting by date, bank and cheque within each salon gives a stable printing order.
        sqlstr += "ORDER BY "
        sqlstr += "   HIMVCORP.SALAO, "
        sqlstr += "   HIMVPAGT.DATAREC, "
        sqlstr += "   HIMVPAGT.BANCO, "
        sqlstr += "   HIMVPAGT.CHEQUE "

        contador = 0

        If gSubOpenDynaset(vDbSys, sqlstr, dbSys) Then

            While dbSys.Read

                sqlLinha = New TableRow()
                sqlLinha.Attributes.Add("class", "tdDetTd")

                ' Even and odd counts alternate between tipo 1 and 2. The observation row below
                ' reuses the same value, so it stays visually grouped with its cheque.
                If contador Mod 2 = 0 Then
                    sqlLinha.Attributes.Add("tipo", "1")
                Else
                    sqlLinha.Attributes.Add("tipo", "2")
                End If

                '==============================================================
                sqlCell = New TableCell()
                sqlCell.Text = Format(gFunMostra(dbSys, "DATA", ""), "dd/MM/yyyy")
                sqlCell.Style.Add("text-align", "left")
                sqlLinha.Cells.Add(sqlCell)

                sqlCell = New TableCell()
                sqlCell.Text = Server.HtmlEncode(gFunMostra(dbSys, "BANCO", ""))
                sqlCell.Style.Add("text-align", "left")
                sqlLinha.Cells.Add(sqlCell)

                sqlCell = New TableCell()
                sqlCell.Text = Server.HtmlEncode(gFunMostra(dbSys, "NO_CHEQUE", ""))
                sqlCell.Style.Add("text-align", "left")
                sqlLinha.Cells.Add(sqlCell)

                sqlCell = New TableCell()
                ' Code and name are joined with a hyphen before encoding, e.g. client 12 named Ana
                ' gives "12-Ana".
                sqlCell.Text = Server.HtmlEncode(gFunMostra(dbSys, "COD_CLI", "") + "-" + gFunMostra(dbSys, "NOME_CLIEN", ""))
                sqlCell.Style.Add("text-align", "left")
                sqlLinha.Cells.Add(sqlCell)

                sqlCell = New TableCell()
                sqlCell.Text = Format(gFunMostra(dbSys, "VlrPagCheq", 0), "#,##0.00")
                sqlCell.Style.Add("text-align", "right")
                sqlLinha.Cells.Add(sqlCell)
                ' The running total adds the same VlrPagCheq value shown in the cell.
                tVlrPagtoCheq += gFunMostra(dbSys, "VlrPagCheq", 0)

                sqlLinha.Cells.Add(sqlCell)

                sprDetalhe.Rows.Add(sqlLinha)
                '==============================================================

                If gFunMostra(dbSys, "CH_OBS", "") <> "" Then

                    ' Built only when CH_OBS is not empty. The blank first cell places the
                    ' observation text under the Banco column onward.
                    sqlLinha = New TableRow()
                    sqlLinha.Attributes.Add("class", "tdDetTd")

                    If contador Mod 2 = 0 Then
                        sqlLinha.Attributes.Add("tipo", "1")
                    Else
                        sqlLinha.Attributes.Add("tipo", "2")
                    End If

                    sqlCell = New TableCell()
                    sqlLinha.Cells.Add(sqlCell)

                    sqlCell = New TableCell()
                    sqlCell.Text = Server.HtmlEncode(gFunMostra(dbSys, "CH_OBS", ""))
                    sqlCell.ColumnSpan = 4
                    sqlCell.Style.Add("text-align", "left")
                    sqlLinha.Cells.Add(sqlCell)

                    sprDetalhe.Rows.Add(sqlLinha)

                End If


                contador += 1
                ' TotGer counts cheques only, not observation rows. Three cheques with one
                ' observation therefore show "Total (3)".
                TotGer += 1
            End While

            sqlLinha = New TableRow()
            sqlLinha.Attributes.Add("class", "tdTotProf")

            sqlCell = New TableCell()
            sqlCell.Text = "Total" & " (" & Trim(TotGer) & ")"
            sqlCell.Style.Add("text-align", "left")
            ' Spanning four columns puts the summed value under the Valor column.
            sqlCell.ColumnSpan = 4
            sqlLinha.Cells.Add(sqlCell)

            sqlCell = New TableCell()
            sqlCell.Text = Format(tVlrPagtoCheq, "#,##0.00")
            sqlCell.Style.Add("text-align", "right")
            sqlLinha.Cells.Add(sqlCell)

            sprDetalhe.Rows.Add(sqlLinha)


            ' The reader is closed here so the caller can close the connection afterwards.
            dbSys.Close()

        End If

    End Sub


End Class
