' Builds a read-only check of one day's orders ("comandas") for the current salon. The page first
' renders empty; a one-shot timer then posts back, and that postback opens the database with the
' session credentials and fills the sprDetalhe table. gSubImprimeComiss runs a single UNION query
' that returns one group row per order code, followed by that order's item rows, and turns each
' record into a table row. Each group row stores its logging day, which the item rows after it are
' compared against. A counter that restarts at every group drives the alternating item styles.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Public Class frmConfElradex_content
    Inherits System.Web.UI.Page

    Protected WithEvents Body As HtmlGenericControl
    Protected WithEvents form1 As HtmlForm
    Protected WithEvents ScriptManager1 As ScriptManager
    Protected WithEvents UpdateProgress1 As UpdateProgress
    Protected WithEvents UpdatePanel1 As UpdatePanel
    Protected WithEvents header_print As HtmlGenericControl
    Protected WithEvents PnlContent2 As Panel
    Protected WithEvents sprDetalhe As Table
    Protected WithEvents Condicao As HiddenField
    Protected WithEvents pnlErro As Panel
    Protected WithEvents lblErro As Label
    Protected WithEvents Timer1 As System.Web.UI.Timer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'verifica a autenticação do usuário
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            ' The redirect runs as a script on body load and changes the parent document's
            ' location, so the whole enclosing page leaves, not only this frame.
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            ' Leaving here means a request without a logged user never opens the database.
            Exit Sub
        End If

        If IsPostBack Then 'Caso Seja a chamada por ocasião de uma rotina parcial de um controle da tela 
            'aqui devem entrar as decisões que dizem quais procedimentos serão efetivados 
            'para toda rotina parcial da tela, assim essa rotina será mais eficaz que o page_load  
            mSubCarregaTela()
        End If
        ' The timer only runs on the first request. Its tick causes the postback that loads the
        ' data, and disabling it on every postback stops the load from repeating.
        Timer1.Enabled = (Not IsPostBack)

    End Sub

    ''' <summary>
    ''' Opens a connection, renders the report into it, then reveals the content panel. On failure
    ''' the error panel shows the text held in gsErro instead.
    ''' </summary>
    Private Sub mSubCarregaTela()
        Dim vDbSys As New SqlConnection
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), vDbSys) = True Then
            gSubImprimeComiss(vDbSys)
            PnlContent2.Visible = True
            ' The connection is closed only on the success branch, after gSubImprimeComiss has
            ' finished reading with it.
            vDbSys.Close()
        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If
    End Sub

    ''' <summary>
    ''' Adds a header row and then one row per query record to sprDetalhe. The caller supplies the
    ''' already-open connection and keeps ownership of it.
    ''' </summary>
    Public Sub gSubImprimeComiss(ByVal vDbSys As SqlConnection)
        Dim vRs As SqlDataReader = Nothing
        Dim vCmd, vData As String
        Dim vRowFunc As TableRow
        Dim vCellFunc As TableCell
        Dim vCodAtend As String
        Dim vDtAuxFim As String = ""
        Dim vData2, vHeader As String
        Dim vContador As Integer
        ' DataFat is expected as dd/mm/yyyy. Its positions are sliced below, so another layout
        ' would produce a wrong filter without raising an error.
        vData = Request.QueryString("DataFat")
        vData2 = ""
        vRowFunc = New TableRow
        'Cria as colunas do subGrid
        vCellFunc = New TableCell

        vHeader = "Conferencia de Comandas: " & vData
        header_print.InnerText = vHeader
        ' Reorders the characters into yyyymmdd for the SQL filter: characters 7-10, then 4-5,
        ' then 1-2.
        vData = Mid(vData, 7, 4) & Mid(vData, 4, 2) & Mid(vData, 1, 2)

        'exibe o detalhe

        'CABEÇALHO
        Dim tablerowCAB2 As New TableRow
        ' Marking the row as TableHeader renders it inside a thead section, apart from the data
        ' rows.
        tablerowCAB2.TableSection = TableRowSection.TableHeader
        Dim cellComanda As New TableCell
        Dim cellServico As New TableCell
        Dim cellValor As New TableCell
        Dim cellData As New TableCell
        Dim cellUsuario As New TableCell
        cellComanda.Attributes.Add("class", "tblDetCab tbCenter")
        ' Str puts a leading space before positive numbers. Trim removes it, so the style value
        ' becomes "96px".
        cellComanda.Style.Add("width", Trim(Str(96)) & "px")
        cellComanda.Text = "Comanda"
        cellServico.Attributes.Add("class", "tblDetCab tbCenter")
        cellServico.Style.Add("width", Trim(Str(360)) & "px")
        cellServico.Text = "Cliente / Serviço"
        cellValor.Attributes.Add("class", "tblDetCab tbCenter")
        cellValor.Style.Add("width", Trim(Str(96)) & "px")
        cellValor.Text = "Valor"
        cellData.Attributes.Add("class", "tblDetCab tbCenter")
        cellData.Style.Add("width", Trim(Str(96)) & "px")
        cellData.Text = "Dt.Oper"
        cellUsuario.Attributes.Add("class", "tblDetCab tbCenter")
        cellUsuario.Style.Add("width", Trim(Str(96)) & "px")
        cellUsuario.Text = "Usuário"
        tablerowCAB2.Cells.Add(cellComanda)
        tablerowCAB2.Cells.Add(cellServico)
        tablerowCAB2.Cells.Add(cellValor)
        tablerowCAB2.Cells.Add(cellData)
        tablerowCAB2.Cells.Add(cellUsuario)
        sprDetalhe.Rows.Add(tablerowCAB2)

        ' The text is built by concatenation. Every embedded value is passed through Replace,
        ' which doubles single quotes so each stays inside its SQL string literal.
        vCmd = ""
        vCmd = vCmd & "SELECT "
        vCmd = vCmd & "   LGMVCORP.DATA, "
        vCmd = vCmd & "   LGMVCORP.CODIGO, "
        vCmd = vCmd & "   0 as FlaTipo, "
        vCmd = vCmd & "   LGMVCORP.DataLog, "
        vCmd = vCmd & "   LGMVCORP.VALOR, "
        vCmd = vCmd & "   LGMVCORP.VALORDESC, "
        vCmd = vCmd & "   HIMVCORP.Nome_Clien,"
        vCmd = vCmd & "   NULL AS MOVTO, "
        vCmd = vCmd & "   NULL AS VALOR_SERV, "
        vCmd = vCmd & "   NULL AS VALOR_TOT_SERV, "
        vCmd = vCmd & "   NULL AS CODSRV,"
        vCmd = vCmd & "   NULL AS ESPECIFICA,"
        vCmd = vCmd & "   NULL AS NomFunc "
        vCmd = vCmd & "FROM LGMVCORP "
        vCmd = vCmd & "     LEFT JOIN HIMVCORP "
        vCmd = vCmd & "       ON HIMVCORP.Salao = LGMVCORP.Salao And "
        vCmd = vCmd & "          HIMVCORP.Codigo = LGMVCORP.Codigo "
        vCmd = vCmd & "Where LGMVCORP.Data = '" & Replace(vData, "'", "''") & "' And "
        vCmd = vCmd & "      LGMVCORP.Salao = '" & Replace(gSalaoCorr, "'", "''") & "' "
        vCmd = vCmd & " "
        ' The first SELECT yields group rows (FlaTipo 0), and the second yields item rows (FlaTipo
        ' 1) with NULL in the other branch's columns. UNION removes identical rows from the
        ' combined result.
        vCmd = vCmd & "UNION"
        vCmd = vCmd & " "
        vCmd = vCmd & "SELECT "
        vCmd = vCmd & "   LGMVCORP.DATA, "
        vCmd = vCmd & "   LGMVCORP.CODIGO, "
        vCmd = vCmd & "   1 as FlaTipo,    "
        vCmd = vCmd & "   LGMVITEM.DATALOG,"
        vCmd = vCmd & "   NULL AS VALOR, "
        vCmd = vCmd & "   NULL AS VALORDESC, "
        vCmd = vCmd & "   NULL AS Nome_Clien, "
        vCmd = vCmd & "   LGMVITEM.MOVTO, "
        vCmd = vCmd & "   LGMVITEM.VALOR AS VALOR_SERV, "
        vCmd = vCmd & "   LGMVITEM.VALOR_TOT AS VALOR_TOT_SERV, "
        vCmd = vCmd & "   LGMVITEM.SERV AS CODSRV, "
        vCmd = vCmd & "   HICADSRV.ESPECIFICA, "
        ' Takes the abbreviation of the staff member in CodAju when one is found, and otherwise
        ' the one in CodUsu.
        vCmd = vCmd & "   COALESCE(P1.ABREV, P.ABREV) AS NomFunc "
        vCmd = vCmd & "FROM LGMVCORP "
        vCmd = vCmd & "     LEFT JOIN LGMVITEM "
        vCmd = vCmd & "       ON LGMVITEM.SALAO = LGMVCORP.SALAO AND "
        vCmd = vCmd & "          LGMVITEM.CODIGO = LGMVCORP.CODIGO "
        vCmd = vCmd & "     LEFT JOIN HICADSRV "
        vCmd = vCmd & "       ON HICADSRV.CODIGO = LGMVITEM.SERV "
        vCmd = vCmd & "     LEFT JOIN HICDFUNC P "
        vCmd = vCmd & "       ON P.SALAO = LGMVITEM.SALAO AND P.CODIGO = LGMVITEM.CodUsu "
        vCmd = vCmd & "     LEFT JOIN HICDFUNC P1 "
        vCmd = vCmd & "       ON P1.SALAO = LGMVITEM.SALAO AND P1.CODIGO = LGMVITEM.CodAju "
        vCmd = vCmd & "Where "
        vCmd = vCmd & "   LGMVCORP.Data = '" & Replace(vData, "'", "''") & "' And "
        vCmd = vCmd & "   LGMVCORP.Salao = '" & Replace(gSalaoCorr, "'", "''") & "' and "
        ' This condition drops orders that have no item rows from the second branch. Those orders
        ' still appear once through the first branch.
        vCmd = vCmd & "   LGMVITEM.CODIGO IS NOT NULL "
        ' Sorting by code and then FlaTipo puts each order's group row (0) ahead of its items (1).
        ' The loop below relies on this order.
        vCmd = vCmd & "ORDER BY "
        vCmd = vCmd & "   LGMVCORP.CODIGO, "
        vCmd = vCmd & "   FlaTipo, "
        vCmd = vCmd & "   CODSRV, "
        vCmd = vCmd & "   DATALOG "
        vContador = 0
        If gSubOpenDynaset(vDbSys, vCmd, vRs) = True Then
            While vRs.Read
                'insere um linha por grupo
                If gFunMostra(vRs, "FlaTipo", 0) = 0 Then 'Grupo (Comanda)
                    vCodAtend = gFunMostra(vRs, "CODIGO", "")
                    vRowFunc = New TableRow
                    vRowFunc.Attributes.Add("class", "tdHeadProf")

                    vCellFunc = New TableCell
                    vCellFunc.Text = Server.HtmlEncode(gFunMostra(vRs, "CODIGO", ""))
                    vCellFunc.Style.Add("text-align", "left")
                    vRowFunc.Cells.Add(vCellFunc)

                    vCellFunc = New TableCell
                    vCellFunc.Text = Server.HtmlEncode(gFunMostra(vRs, "Nome_Clien", ""))
                    vCellFunc.Style.Add("text-align", "left")
                    vRowFunc.Cells.Add(vCellFunc)

                    vCellFunc = New TableCell
                    ' The fallback of 0 makes the value column print "0.00" rather than blank.
                    vCellFunc.Text = Format(gFunMostra(vRs, "VALOR", 0), "#,##0.00")
                    vCellFunc.Style.Add("text-align", "right")
                    vRowFunc.Cells.Add(vCellFunc)

                    vCellFunc = New TableCell
                    ' DataLog is read as yyyyMMddHHmm. Positions 7-8, 5-6 and 3-4 give dd/mm/yy,
                    ' and positions 9-10 and 11-12 give hh:mm.
                    vCellFunc.Text = Server.HtmlEncode(Mid(gFunMostra(vRs, "DataLog", ""), 7, 2) & "/" & Mid(gFunMostra(vRs, "DataLog", ""), 5, 2) & "/" & Mid(gFunMostra(vRs, "DataLog", ""), 3, 2) & " " & Mid(gFunMostra(vRs, "DataLog", ""), 9, 2) & ":" & Mid(gFunMostra(vRs, "DataLog", ""), 11, 2))
                    vCellFunc.Style.Add("text-align", "left")
                    vRowFunc.Cells.Add(vCellFunc)

                    ' Keeps the yyyyMMdd day of the group's log, so each item's log day can be
                    ' compared with it.
                    vDtAuxFim = Mid(gFunMostra(vRs, "DataLog", ""), 1, 8)

                    ' The user column stays empty on group rows and is filled only on item rows.
                    vCellFunc = New TableCell
                    vRowFunc.Cells.Add(vCellFunc)

                    sprDetalhe.Rows.Add(vRowFunc)

                    'Zera o contador de linhas
                    vContador = 0
                Else 'DETALHE
                    vRowFunc = New TableRow
                    vRowFunc.Attributes.Add("class", "tdDetTd")

                    ' An item gets tipo "Erro" when its movement is DEL or when it was logged on a
                    ' different day from its group row. For example, a group logged on day X with
                    ' an item logged on day X+1 is flagged.
                    If (gFunMostra(vRs, "MOVTO", "") = "DEL") Or (vDtAuxFim <> Mid(gFunMostra(vRs, "DataLog", ""), 1, 8)) Then 'Painel inativo
                        vRowFunc.Attributes.Add("tipo", "Erro")
                    Else 'Ativo
                        ' Items that are not flagged alternate between tipo "1" and "2" according
                        ' to the counter's parity, starting at "1" after each group.
                        If vContador Mod 2 = 0 Then
                            vRowFunc.Attributes.Add("tipo", "1")
                        Else
                            vRowFunc.Attributes.Add("tipo", "2")
                        End If

                    End If
                    ' The counter also advances for flagged rows, so the alternation counts every
                    ' item position, not only unflagged ones.
                    vContador = vContador + 1

                    ' The order column is left empty so item rows sit visually under their group
                    ' row.
                    vCellFunc = New TableCell
                    vRowFunc.Cells.Add(vCellFunc)

                    vCellFunc = New TableCell
                    ' Deleted items are shown in bold with an "EXC: " prefix before the service
                    ' description.
                    If gFunMostra(vRs, "MOVTO", "") = "DEL" Then
                        vCellFunc.Style.Add("font-weight", "bold")
                        vCellFunc.Text = "EXC: " + Server.HtmlEncode(gFunMostra(vRs, "ESPECIFICA", ""))
                    Else
                        vCellFunc.Text = Server.HtmlEncode(gFunMostra(vRs, "ESPECIFICA", ""))
                    End If
                    vCellFunc.Style.Add("text-align", "left")
                    vRowFunc.Cells.Add(vCellFunc)

                    vCellFunc = New TableCell
                    ' Shows the item's total value (VALOR_TOT) rather than its unit value.
                    vCellFunc.Text = Format(gFunMostra(vRs, "VALOR_TOT_SERV", 0), "#,##0.00")
                    vCellFunc.Style.Add("text-align", "right")
                    vRowFunc.Cells.Add(vCellFunc)

                    vCellFunc = New TableCell
                    vCellFunc.Text = Server.HtmlEncode(Mid(gFunMostra(vRs, "DataLog", ""), 7, 2) & "/" & Mid(gFunMostra(vRs, "DataLog", ""), 5, 2) & "/" & Mid(gFunMostra(vRs, "DataLog", ""), 3, 2) & " " & Mid(gFunMostra(vRs, "DataLog", ""), 9, 2) & ":" & Mid(gFunMostra(vRs, "DataLog", ""), 11, 2))
                    ' Only a day mismatch makes the date bold. A DEL movement on the same day
                    ' keeps a normal date.
                    If (vDtAuxFim <> Mid(gFunMostra(vRs, "DataLog", ""), 1, 8)) Then 'Painel inativo
                        vCellFunc.Style.Add("font-weight", "bold")
                    End If
                    vCellFunc.Style.Add("text-align", "left")
                    vRowFunc.Cells.Add(vCellFunc)

                    vCellFunc = New TableCell
                    ' The abbreviation chosen by COALESCE in the query is shown as the user.
                    vCellFunc.Text = Server.HtmlEncode(gFunMostra(vRs, "NomFunc", ""))
                    vCellFunc.Style.Add("text-align", "left")
                    vRowFunc.Cells.Add(vCellFunc)

                    sprDetalhe.Rows.Add(vRowFunc)

                End If
            End While
            ' The reader is closed only when gSubOpenDynaset reported success. If the query fails,
            ' the table keeps just its header row.
            vRs.Close()
        End If

    End Sub

End Class
