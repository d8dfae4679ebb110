' Builds the report filter page: the "Tipo" query string value chooses the title, the client-side
' handler for the report button and which filter panels are shown. On every load the date fields
' are reset to today and all panels are hidden, then the matching branch turns on only the panels
' that report uses. For the commission and product-exit or product-sale reports, a connection is
' opened from the session credentials, the professional dropdown is filled through
' mSubPreencheProf, and the caller then closes the connection. Each load ends by registering a
' startup script that calls Resize.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class frmSelData
    Inherits System.Web.UI.Page
    'Parametros passado para o formulário
    'Tipo

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The connection is opened only inside the branches that call gSubAbreDatabase, and each
        ' of those branches closes it itself.
        Dim DbAuxgl As New SqlConnection
        Dim vTipoRela As String
        ' A missing or unrecognised value matches no branch, which leaves the title and button
        ' handler untouched and every filter panel hidden.
        vTipoRela = Request.QueryString("Tipo")

        ' Day-first dates with a four-digit year fill the single-date and period fields, and
        ' MesAno gets month/year.
        DataFat.Text = Format(Now, "dd/MM/yyyy")

        txtDataDe.Text = Format(Now, "dd/MM/yyyy")
        txtDataAte.Text = Format(Now, "dd/MM/yyyy")

        MesAno.Text = Format(Now, "MM/yyyy")

        ' Every panel is hidden first, so each branch only has to switch on the ones it needs.
        divFilDtaFat.Visible = False
        divFilCxaFat.Visible = False
        divFilPeriodo.Visible = False

        divFilProfiss.Visible = False
        divFilFatura.Visible = False

        divFilMesAno.Visible = False

        If vTipoRela = "ListaComissProf" Then
            DivTitulo.InnerText = "Comissão Profissional"
            BtnRelatorio.Attributes.Add("onclick", "BtnComissaoProf(this);")

            divFilPeriodo.Visible = True
            divFilProfiss.Visible = True

            divFilFatura.Visible = True

            ' If the connection fails, the period and professional panels stay visible but the
            ' dropdown is not refilled.
            If gSubAbreDatabase(Session("UserDB"), Session("Password"), DbAuxgl) Then
                Dim gnParRelComissao As Integer, gnParComVista As Integer, gnFlaZen As Integer

                ' Val reads only the leading numeric part of the parameter text, so a non-numeric
                ' value becomes 0.
                gnParRelComissao = Val(gFunPegaParametroSQL(DbAuxgl, "gnParRelComissao", "0"))
                gnParComVista = Val(gFunPegaParametroSQL(DbAuxgl, "gnParComVista", "0"))
                gnFlaZen = Val(gFunPegaParametroSQL(DbAuxgl, "gnFlaZen", "0"))

                ' Visible=True keeps the invoice panel in the markup, while this inline style
                ' hides it in the browser. The next Style.Add replaces display with an empty value
                ' only for the combination 0, 0, 1. For example, gnParRelComissao=0, gnFlaZen=1,
                ' gnParComVista=1 leaves the panel hidden.
                divFilFatura.Style.Add("display", "none")

                If gnParRelComissao = 0 AndAlso gnFlaZen = 0 AndAlso gnParComVista = 1 Then
                    divFilFatura.Style.Add("display", "")
                End If

                mSubPreencheProf(DbAuxgl)

                DbAuxgl.Close()
            End If

        ElseIf vTipoRela = "ListaComissAjud" Then
            ' Same as the professional commission branch, including the invoice-panel rule; only
            ' the title and client handler differ.
            DivTitulo.InnerText = "Comissão Assistente"
            BtnRelatorio.Attributes.Add("onclick", "BtnComissaoAjud(this);")

            divFilPeriodo.Visible = True
            divFilProfiss.Visible = True

            divFilFatura.Visible = True

            If gSubAbreDatabase(Session("UserDB"), Session("Password"), DbAuxgl) Then
                Dim gnParRelComissao As Integer, gnParComVista As Integer, gnFlaZen As Integer

                gnParRelComissao = Val(gFunPegaParametroSQL(DbAuxgl, "gnParRelComissao", "0"))
                gnParComVista = Val(gFunPegaParametroSQL(DbAuxgl, "gnParComVista", "0"))
                gnFlaZen = Val(gFunPegaParametroSQL(DbAuxgl, "gnFlaZen", "0"))

                divFilFatura.Style.Add("display", "none")

                If gnParRelComissao = 0 AndAlso gnFlaZen = 0 AndAlso gnParComVista = 1 Then
                    divFilFatura.Style.Add("display", "")
                End If

                mSubPreencheProf(DbAuxgl)

                DbAuxgl.Close()
            End If

        ElseIf vTipoRela = "ListaComissSub" Then
            ' Sub-salon commission asks only for a period and reads nothing from the database.
            DivTitulo.InnerText = "Comissão Sub-Salão"
            BtnRelatorio.Attributes.Add("onclick", "BtnComissaoSub(this);")

            divFilPeriodo.Visible = True

        ElseIf vTipoRela = "ListaComProdProf" Then
            DivTitulo.InnerText = "Saída de Produtos (Profissional)"
            BtnRelatorio.Attributes.Add("onclick", "BtnComProdProf(this);")
            divFilPeriodo.Visible = True
            divFilProfiss.Visible = True

            ' The product reports fill the professional list but do not read the commission
            ' parameters and never show the invoice panel.
            If gSubAbreDatabase(Session("UserDB"), Session("Password"), DbAuxgl) Then
                mSubPreencheProf(DbAuxgl)
                DbAuxgl.Close()
            End If

        ElseIf vTipoRela = "ListaComProdVend" Then
            DivTitulo.InnerText = "Venda de Produtos"
            BtnRelatorio.Attributes.Add("onclick", "BtnComProdVend(this);")
            divFilPeriodo.Visible = True
            divFilProfiss.Visible = True

            If gSubAbreDatabase(Session("UserDB"), Session("Password"), DbAuxgl) Then
                mSubPreencheProf(DbAuxgl)
                DbAuxgl.Close()
            End If

        ElseIf vTipoRela = "FechaDetalhe" Then
            DivTitulo.InnerText = "Analítico - Salão"
            BtnRelatorio.Attributes.Add("onclick", "BtnConsultaDetalhe(this);")
            divFilPeriodo.Visible = True

        ElseIf vTipoRela = "ListaCheques" Then
            DivTitulo.InnerText = "Relação de Cheques"
            BtnRelatorio.Attributes.Add("onclick", "BtnListaCheques(this);")
            divFilPeriodo.Visible = True

        ElseIf vTipoRela = "ListaCartao" Then
            DivTitulo.InnerText = "Relação de C.Crédito"
            BtnRelatorio.Attributes.Add("onclick", "BtnListaCartao(this);")
            divFilPeriodo.Visible = True

        ElseIf vTipoRela = "ListaCaixinha" Then
            DivTitulo.InnerText = "Relação de Gorjetas"
            BtnRelatorio.Attributes.Add("onclick", "BtnListaCaixinha(this);")
            divFilPeriodo.Visible = True

        ElseIf vTipoRela = "ListaCliPend" Then
            ' Pending clients shows no filter panel at all.
            DivTitulo.InnerText = "Clientes pendente"
            BtnRelatorio.Attributes.Add("onclick", "BtnCliPendente(this);")

        ElseIf vTipoRela = "ConfElradex" Then
            DivTitulo.InnerText = "Conferencia de Comandas"
            BtnRelatorio.Attributes.Add("onclick", "BtnConfElradex(this);")
            ' Comanda checking uses the single date field instead of a period.
            divFilDtaFat.Visible = True

        ElseIf vTipoRela = "OcoElradex" Then
            DivTitulo.InnerText = "Ocorrencia de Comandas"
            BtnRelatorio.Attributes.Add("onclick", "BtnOcoElradex(this);")
            divFilPeriodo.Visible = True

        ElseIf vTipoRela = "OcoAgenda" Then
            DivTitulo.InnerText = "Ocorrencia de Agenda"
            BtnRelatorio.Attributes.Add("onclick", "BtnOcoAgenda(this);")
            divFilPeriodo.Visible = True

        ElseIf vTipoRela = "ListaServ" Then
            ' The service and product listings from here to the end of the chain show no filters.
            DivTitulo.InnerText = "Lista de Serviços"
            BtnRelatorio.Attributes.Add("onclick", "BtnListaServ(this);")

        ElseIf vTipoRela = "ListaProd" Then
            DivTitulo.InnerText = "Lista de Produtos (Cliente)"
            BtnRelatorio.Attributes.Add("onclick", "BtnListaProd(this);")

        ElseIf vTipoRela = "ListaProd2" Then
            DivTitulo.InnerText = "Lista de Produtos (Profissional)"
            BtnRelatorio.Attributes.Add("onclick", "BtnListaProd2(this);")
        ElseIf vTipoRela = "RelProEst" Then
            DivTitulo.InnerText = "Lista de Produtos (Estoque)"
            BtnRelatorio.Attributes.Add("onclick", "BtnRelProEst(this);")
        End If

        ' A new GUID as the key means the registration is never skipped as a duplicate, so Resize
        ' runs after the full load and after UpdatePanel partial updates.
        ScriptManager.RegisterStartupScript(Me, GetType(UpdatePanel), Guid.NewGuid().ToString(), "Resize();", True)
    End Sub

    ''' <summary>
    ''' Lists the distinct users of the current salon who are enabled for activity code 'CMDREC'.
    ''' The WHERE condition on SegAtivCab.CodAtv drops rows with no matching activity, so that LEFT
    ''' JOIN filters like an inner join.
    ''' </summary>
    Sub mSubPreencheCxa(ByVal vDbSys As SqlConnection)
        Dim rsHicdFunc As SqlDataReader = Nothing
        Dim vSql As String = ""

        vSql = ""
        vSql = vSql & "SELECT DISTINCT "
        vSql = vSql & "   HICDFUNC.CODIGO,  "
        vSql = vSql & "   HICDFUNC.NOME "
        vSql = vSql & "FROM SegHabilCab "
        vSql = vSql & "     LEFT JOIN SegAtivCab "
        vSql = vSql & "        ON SegAtivCab.SeqReg  = SegHabilCab.SeqSer "
        vSql = vSql & "     LEFT JOIN HICDFUNC "
        vSql = vSql & "        ON HICDFUNC.CODIGO = SegHabilCab.CodUsu AND "
        vSql = vSql & "           HICDFUNC.SALAO = SegHabilCab.SALAO "
        vSql = vSql & "WHERE "
        vSql = vSql & "   SegAtivCab.CodAtv = 'CMDREC' AND "
        ' Single quotes are doubled so the salon code stays inside the SQL literal; for example,
        ' O'X becomes 'O''X'.
        vSql = vSql & "   SegHabilCab.Salao  = '" & Replace(Trim(gSalaoCorr), "'", "''") & "'     "

        cboCaixa.Items.Clear()

        cboCaixa.Items.Add(New ListItem("<TODOS>", "000"))

        ' The reader is closed here, but the connection belongs to the caller and stays open.
        If gSubOpenDynaset(vDbSys, vSql, rsHicdFunc) Then
            Do While rsHicdFunc.Read
                cboCaixa.Items.Add(New ListItem(gFunMostra(rsHicdFunc, "NOME", ""), gFunMostra(rsHicdFunc, "CODIGO", 0)))
            Loop
            rsHicdFunc.Close()
        End If
    End Sub
    Sub mSubPreencheProf(ByVal vDbSys As SqlConnection)
        Dim rsHicdFunc As SqlDataReader = Nothing
        Dim vSql As String = ""

        vSql = ""
        vSql = vSql & "SELECT "
        vSql = vSql & "   Codigo, "
        vSql = vSql & "   Nome, "
        vSql = vSql & "   Cargo "
        vSql = vSql & "FROM "
        vSql = vSql & "   HICdFunc "
        vSql = vSql & "WHERE "
        vSql = vSql & "   SALAO = '" & Replace(Trim(gSalaoCorr), "'", "''") & "' AND "
        vSql = vSql & "   FlagProf = 'P' "
        vSql = vSql & "ORDER BY Nome "

        cboProfiss.Items.Clear()

        cboProfiss.Items.Add(New ListItem("<TODOS>", "000"))

        If gSubOpenDynaset(vDbSys, vSql, rsHicdFunc) Then
            Do While rsHicdFunc.Read
                ' Rows with a blank name are skipped. The text is the untrimmed name followed by
                ' the trimmed role in parentheses, so Ana with role "Manicure " shows as
                ' "Ana(Manicure)". The value is the employee code.
                If Trim(gFunMostra(rsHicdFunc, "NOME", "")) <> "" Then
                    cboProfiss.Items.Add(New ListItem(gFunMostra(rsHicdFunc, "NOME", "") + "(" + Trim(gFunMostra(rsHicdFunc, "Cargo", "")) + ")", gFunMostra(rsHicdFunc, "CODIGO", "")))
                End If

            Loop
            ' Only the reader is closed; Page_Load closes the connection after this returns.
            rsHicdFunc.Close()
        End If
    End Sub

End Class
