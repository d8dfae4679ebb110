' Builds a per-employee daily summary of services, payment-type totals and commissions for one
' date. Page_Load turns away requests without a session user, and only on a postback calls
' mSubCarregaTela. That method reads the date and optional employee code from the query string and
' opens a connection with the session credentials. It picks a detailed or short column layout from
' the gnParComVista parameter, runs CriaComissao and reads its ## temporary tables inside one
' transaction, then adds one sprDetalhe row per employee. When no employee was given it adds a
' product-sales row; header, data and product rows keep 14 cells in the detailed layout and 5 in
' the short one.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls


Public Class frmFechaProf_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"

            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")

            Exit Sub
        End If

        ' The report is built only on postbacks. The first request renders the empty page with
        ' Timer1 enabled, and the assignment below turns the timer off on every postback.
        If IsPostBack = True Then
            mSubCarregaTela()
        End If

        Timer1.Enabled = Not IsPostBack

    End Sub

    ''' <summary>
    ''' Fills sprDetalhe from query string values and the session database, or shows pnlErro with
    ''' gsErro when the connection cannot be opened. The header, the SELECT columns and the data-row
    ''' cells all branch on the same dVal, so changing one layout means changing all three places
    ''' together.
    ''' </summary>
    Private Sub mSubCarregaTela()

        Dim sData As String
        Dim sCodCxa As String
        Dim sCodProf As String

        sData = Request.QueryString("DataFat")
        sCodCxa = Request.QueryString("CodCxa")
        sCodProf = Request.QueryString("CodProf")

        Dim sTitulo As String = ""

        sTitulo = "Resumo do dia - Profissional: " & sData

        ' The title shows the date exactly as received, before it is reordered below.
        header_print.InnerText = sTitulo

        ' Reorders a dd/mm/yyyy value into yyyymmdd for SQL: characters 7 to 10 give the year, 4
        ' to 5 the month and 1 to 2 the day. A value in another shape yields a scrambled string,
        ' which is still sent to SQL as is.
        sData = Mid(sData, 7, 4) & Mid(sData, 4, 2) & Mid(sData, 1, 2)



        ' *********************************************************
        ' *********** Abre a conexao com o banco de dados *********
        ' *********************************************************

        Dim iRet As Boolean

        Dim dbsSrv As New SqlConnection
        ' gSubAbreDatabase opens dbsSrv with the session login and returns whether it succeeded;
        ' on False only the error panel is shown.
        iRet = gSubAbreDatabase(Session("UserDB"), Session("Password"), dbsSrv)
        If iRet = True Then

            Dim sSql As String = ""
            Dim dynSrv As SqlDataReader = Nothing
            Dim dVal As Double

            ' The parameter comes back as text with "0" as its default. Val turns it into a
            ' number, and text not starting with a number gives 0, which selects the detailed
            ' layout.
            dVal = Val(gFunPegaParametroSQL(dbsSrv, "gnParComVista", "0"))

            If dVal = 0 Then
                Dim tr As New TableRow
                Dim tc As TableCell

                tc = New TableCell

                tc = New TableCell

                ' Detailed header of 14 cells. The three text-less cells limited to max-width 1px
                ' separate the quantity, total, commission and fee groups, and every data row
                ' leaves an empty cell in the same positions.
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                ' Trim on a number returns its text, so this gives "90px"; min-width lets the
                ' column grow with its content.
                tc.Style.Add("min-width", Trim(90) & "px")
                tc.Text = "Funcionario"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(30) & "px")
                tc.Text = "Qtde Atend"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(30) & "px")
                tc.Text = "Qtde Cliente"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("max-width", "1px")
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(54) & "px")
                tc.Text = "Total<br>Vista"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(54) & "px")
                tc.Text = "Total<br>C.Debito"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(54) & "px")
                tc.Text = "Total<br>Prazo"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(54) & "px")
                tc.Text = "Total<br>Pendura"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("max-width", "1px")
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(54) & "px")
                tc.Text = "Comissão<br>Vista"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(54) & "px")
                tc.Text = "Comissão<br>Prazo"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(54) & "px")
                tc.Text = "Comissão<br>Pendura"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("max-width", "1px")
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("min-width", Trim(42) & "px")
                tc.Text = "Taxa<br>Cartão"
                tr.Cells.Add(tc)

                sprDetalhe.Rows.Add(tr)
            Else

                Dim tr As New TableRow
                Dim tc As TableCell

                tc = New TableCell

                tc = New TableCell

                ' Short header of five fixed-width cells, matching the five cells added to each
                ' data row in this layout.
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("width", Trim(180) & "px")
                tc.Text = "Funcionario"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("width", Trim(60) & "px")
                tc.Text = "Qtde Atend"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("width", Trim(60) & "px")
                tc.Text = "Qtde Cliente"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("width", Trim(108) & "px")
                tc.Text = "Fatura<br>Total"
                tr.Cells.Add(tc)

                tc = New TableCell
                tc.Attributes.Add("class", "tblDetCab tbCenter")
                tc.Style.Add("width", Trim(108) & "px")

                tc.Text = "Comissão<br>Total"
                tr.Cells.Add(tc)

                sprDetalhe.Rows.Add(tr)

            End If


            sSql = ""

            ' Start and end date are the same day, so the procedure covers only sData. With no
            ' employee in the query string, '000' is passed as CodFunc.
            sSql += "EXEC CriaComissao "
            ' Doubling single quotes keeps the value inside its SQL string literal.
            sSql += "   @DtaIni = '" & Replace(sData, "'", "''") & "', "
            sSql += "   @DtaFim = '" & Replace(sData, "'", "''") & "', "
            sSql += "   @Salao  = '" & gSalaoCorr & "' , "
            If sCodProf <> "" Then
                sSql += "   @CodFunc = '" & Replace(sCodProf, "'", "''") & "' "
            Else
                sSql += "   @CodFunc = '000' "
            End If

            ' CriaComissao fills global temporary tables, shared by every connection: it runs in
            ' one transaction with the reading below, so another run waits until this one has read them.
            gSubExecutaSQL(dbsSrv, "BEGIN TRANSACTION")
            gSubExecutaSQL(dbsSrv, sSql)

            sSql = " "
            ' Sums the procedure's tables per employee and salon, with names taken from HICDFUNC.
            sSql += "SELECT  "
            sSql += "   HICDFUNC.SALAO, "
            sSql += "   HICDFUNC.CODIGO AS CODFUNC, "
            sSql += "   HICDFUNC.ABREV, "
            sSql += "   SUM(A.QtdServ) AS QtdServ, "
            If dVal = 0 Then
                ' Detailed layout: cash is the total minus every other payment type, and COALESCE
                ' makes a missing B row count as 0. For example VlrTot 100, VlrDeb 20, VlrCre 30
                ' and VlrRec 10 give 40 here. The short layout below subtracts only VlrRec and
                ' gives 90.
                sSql += "   SUM(COALESCE(A.VlrTot ,0) - COALESCE(B.VlrDeb ,0) - COALESCE(B.VlrCre ,0) - COALESCE(B.VlrChq ,0) - COALESCE(B.VlrPen ,0) - COALESCE(B.VlrRec ,0) ) AS VlrVista , "
                sSql += "   SUM(COALESCE(A.VlrTotCom ,0) - COALESCE(B.VlrDebCom ,0) - COALESCE(B.VlrCreCom ,0) - COALESCE(B.VlrChqCom ,0) - COALESCE(B.VlrPenCom ,0) - COALESCE(B.VlrRecCom ,0) ) AS VlrVistaCom , "

            Else
                sSql += "   SUM(COALESCE(A.VlrTot ,0) - COALESCE(B.VlrRec ,0) ) AS VlrVista , "
                sSql += "   SUM(COALESCE(A.VlrTotCom ,0) - COALESCE(B.VlrRecCom ,0) ) AS VlrVistaCom , "
            End If
            sSql += "   SUM(B.VlrDeb)      AS VlrDebito, "
            sSql += "   SUM(B.VlrCre)      AS VlrCartao, "
            sSql += "   SUM(B.VlrChq)      AS VlrCheque, "
            sSql += "   SUM(B.VlrPen)      AS VlrCaixa , "
            sSql += "   SUM(B.VlrDebCom)   AS VlrDebitoCom, "
            sSql += "   SUM(B.VlrCreCom)   AS VlrCartaoCom, "
            sSql += "   SUM(B.VlrChqCom)   AS VlrChequeCom, "
            sSql += "   SUM(B.VlrPenCom)   AS VlrCaixaCom, "
            sSql += "   SUM(B.TxaCre)      AS TxaCartao, "
            sSql += "   SUM(B.TxaDeb)      AS TxaDebito,  "
            ' C matches on salon and employee only, so its value repeats on every service row of
            ' that employee; MAX keeps it from being added once per row.
            sSql += "   MAX(C.QtdCli)      AS QtdCli "
            sSql += "FROM  "
            sSql += "   ##ApuraTotalServ A "
            ' LEFT JOIN keeps services that have no deferred-payment row; their B columns are
            ' null.
            sSql += "   LEFT JOIN ##ApuraTotalPrazoServ B "
            sSql += "     ON B.SALAO   = A.SALAO AND  "
            sSql += "        B.CODIGO  = A.CODIGO AND "
            sSql += "        B.CODFUNC = A.CODFUNC AND "
            sSql += "        B.SERV    = A.SERV  "
            sSql += "   LEFT JOIN ##ApuraQtde C "
            sSql += "     ON C.SALAO   = A.SALAO AND  "
            sSql += "        C.CODFUNC = A.CODFUNC "
            ' Grouping is on HICDFUNC columns, so A rows with no matching employee record fall
            ' together into one group with null code and name.
            sSql += "   LEFT JOIN HICDFUNC "
            sSql += "     ON HICDFUNC.SALAO  = A.SALAO   AND  "
            sSql += "        HICDFUNC.CODIGO = A.CODFUNC   "
            sSql += "WHERE  "
            sSql += "   ( "
            ' When gSalaoCorr is '99' the second comparison is true for every row, so no salon
            ' filter applies.
            sSql += "      A.SALAO = '" & gSalaoCorr & "' OR  "
            sSql += "      '" & gSalaoCorr & "' = '99'  "
            sSql += "   ) "
            sSql += "GROUP BY  "
            sSql += "   HICDFUNC.SALAO, "
            sSql += "   HICDFUNC.CODIGO , "
            sSql += "   HICDFUNC.ABREV "
            sSql += "ORDER BY  "
            sSql += "   HICDFUNC.CODIGO       "

            Dim iCt As Integer = 0

            If gSubOpenDynaset(dbsSrv, sSql, dynSrv) = True Then
                While dynSrv.Read

                    Dim tc As TableCell
                    Dim tr As New TableRow
                    tr.Attributes.Add("class", "tdDetTd")
                    ' Rows alternate tipo 1 and 2. iCt carries on into the product row below, so
                    ' the alternation continues there.
                    If (iCt Mod 2 = 0) Then
                        tr.Attributes.Add("tipo", "1")
                    Else
                        tr.Attributes.Add("tipo", "2")
                    End If
                    iCt += 1
                    tc = New TableCell
                    tc.Text = gFunMostra(dynSrv, "ABREV", "")
                    tc.Style.Add("text-align", "left")
                    tr.Cells.Add(tc)

                    tc = New TableCell
                    ' Str puts a leading space before non-negative numbers.
                    tc.Text = Str(gFunMostra(dynSrv, "QtdServ", 0))
                    tc.Style.Add("text-align", "center")
                    tr.Cells.Add(tc)

                    tc = New TableCell
                    tc.Text = Str(gFunMostra(dynSrv, "QtdCli", 0))
                    tc.Style.Add("text-align", "center")
                    tr.Cells.Add(tc)

                    ' Cell order must match the detailed header: an empty cell under each
                    ' separator, then cash, debit, deferred, "pendura", commissions and fees.
                    If dVal = 0 Then
                        tc = New TableCell
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        ' Format gives group separators and two decimals, so 1234.5 becomes
                        ' "1,234.50" under a culture that uses comma grouping and a dot decimal.
                        tc.Text = Format(gFunMostra(dynSrv, "VlrVista", 0), "#,##0.00")
                        tc.Style.Add("text-align", "right")
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        tc.Text = Format(gFunMostra(dynSrv, "VlrDebito", 0), "#,##0.00")
                        tc.Style.Add("text-align", "right")
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        ' The deferred column adds credit card and cheque; debit has its own
                        ' column.
                        tc.Text = Format(gFunMostra(dynSrv, "VlrCartao", 0) + gFunMostra(dynSrv, "VlrCheque", 0), "#,##0.00")
                        tc.Style.Add("text-align", "right")
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        tc.Text = Format(gFunMostra(dynSrv, "VlrCaixa", 0), "#,##0.00")
                        tc.Style.Add("text-align", "right")
                        ' A nonzero "pendura" amount is shown in red.
                        If gFunMostra(dynSrv, "VlrCaixa", 0) <> 0 Then
                            tc.Style.Add("color", "#FF0000")
                        End If
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        ' The cash commission includes the debit commission, while the totals keep
                        ' debit in its own column.
                        tc.Text = Format(gFunMostra(dynSrv, "VlrVistaCom", 0) + gFunMostra(dynSrv, "VlrDebitoCom", 0), "#,##0.00")
                        tc.Style.Add("text-align", "right")
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        tc.Text = Format(gFunMostra(dynSrv, "VlrCartaoCom", 0) + gFunMostra(dynSrv, "VlrChequeCom", 0), "#,##0.00")
                        tc.Style.Add("text-align", "right")
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        tc.Text = Format(gFunMostra(dynSrv, "VlrCaixaCom", 0), "#,##0.00")
                        If gFunMostra(dynSrv, "VlrCaixaCom", 0) <> 0 Then
                            tc.Style.Add("color", "#FF0000")
                        End If
                        tc.Style.Add("text-align", "right")
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        ' The two fee sums are added and shown with four decimals.
                        tc.Text = Format(gFunMostra(dynSrv, "TxaCartao", 0) + gFunMostra(dynSrv, "TxaDebito", 0), "0.0000")
                        tc.Style.Add("text-align", "right")
                        tr.Cells.Add(tc)
                    Else
                        tc = New TableCell
                        tc.Text = Format(gFunMostra(dynSrv, "VlrVista", 0), "#,##0.00")
                        tc.Style.Add("text-align", "right")
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        tc.Text = Format(gFunMostra(dynSrv, "VlrVistaCom", 0), "#,##0.00")
                        tc.Style.Add("text-align", "right")
                        tr.Cells.Add(tc)
                    End If

                    sprDetalhe.Rows.Add(tr)

                End While

                ' A SqlConnection without MARS runs no other command while a reader is open on it,
                ' so the reader is closed before the COMMIT below.
                dynSrv.Close()

            End If
            ' This sits outside the If, so the transaction begun above also ends when the SELECT
            ' could not be opened.
            gSubExecutaSQL(dbsSrv, "COMMIT TRANSACTION")


            ' The product-sales row is added only for the all-employees view.
            If sCodProf = "" Then
                sSql = ""
                sSql += "SELECT "
                sSql += "   SUM(VlProduto) as TOTAL "
                sSql += "FROM "
                sSql += "   HIMVCORP "
                sSql += "WHERE "
                ' Unlike the query above, the salon condition here has no '99' alternative.
                sSql += "   HIMVCORP.DATA  = '" & Replace(sData, "'", "''") & "' AND "
                sSql += "   HIMVCORP.SALAO = '" & gSalaoCorr & "' "

                ' SUM with no GROUP BY returns exactly one row, even when no rows match, so when
                ' the query opens this loop adds exactly one table row.
                If gSubOpenDynaset(dbsSrv, sSql, dynSrv) = True Then

                    While dynSrv.Read
                        Dim tr As New TableRow
                        Dim tc As TableCell
                        tr.Attributes.Add("class", "tdDetTd")
                        If (iCt Mod 2 = 0) Then
                            tr.Attributes.Add("tipo", "1")
                        Else
                            tr.Attributes.Add("tipo", "2")
                        End If
                        iCt += 1
                        tc = New TableCell
                        tc.Text = "Venda Prod."
                        tc.Style.Add("text-align", "left")
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        tr.Cells.Add(tc)

                        tc = New TableCell
                        tr.Cells.Add(tc)

                        ' Empty cells pad the row to the detailed header's 14 columns and place
                        ' the product total under "Total Vista".
                        If dVal = 0 Then
                            tc = New TableCell
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tc.Text = Format(gFunMostra(dynSrv, "TOTAL", 0), "#,##0.00")
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                        Else
                            ' In the short layout the product total goes under "Fatura Total", and
                            ' an empty commission cell completes the five columns.
                            tc = New TableCell
                            tc.Text = Format(gFunMostra(dynSrv, "TOTAL", 0), "#,##0.00")
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                            tc = New TableCell
                            tc.Style.Add("text-align", "right")
                            tr.Cells.Add(tc)

                        End If


                        sprDetalhe.Rows.Add(tr)

                    End While

                    dynSrv.Close()

                End If
            End If

            ' The content panel is shown once the queries have run, even when they returned no
            ' employee rows.
            PnlContent2.Visible = True

        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If

        ' This runs on both branches, so dbsSrv is also closed after a failed open.
        dbsSrv.Close()

    End Sub

End Class
