#Region " Imports"

Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

#End Region

#Region " Class "

Public Partial Class frmOcoElradex_content
    Inherits System.Web.UI.Page

#Region " Procedimentos "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' An empty or missing user ID means the session expired or the user is not allowed: the
        ' message and return URL are left in session for the error page, an OnLoad script sends
        ' the parent window there, and Exit Sub stops all report work.
        If Session("gsUserID") = "" Then '-- Se a sessão expirar, a pagina do chamada será a de inicio
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If

        ' The report is built only on postback, so the first request returns the page without
        ' querying the database.
        If IsPostBack Then
            Call mSubCarregaTela()
        End If

        ' The timer runs only on the first request; its tick posts back, that postback builds the
        ' report and switches the timer off, so the load happens once.
        Timer1.Enabled = Not IsPostBack

    End Sub

    ''' <summary>
    ''' Opens a connection with the credentials kept in session; on success fills the grid and shows
    ''' the content panel, otherwise shows the error text left in gsErro.
    ''' </summary>
    Private Sub mSubCarregaTela()

        Dim DbSys As New SqlConnection

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), DbSys) Then

            Call gSubImprimeComiss(DbSys)

            PnlContent2.Visible = True

            DbSys.Close()
        Else
            pnlErro.Visible = True
            lblErro.Text = gsErro
        End If
    End Sub

    ''' <summary>
    ''' Builds the log grid from the query string: NomTab picks the table whose operations are
    ''' listed, and DataDe and DataAte bound the period, each read by position as dd/mm/yyyy.
    ''' </summary>
    Sub gSubImprimeComiss(ByVal vDbSys As SqlConnection)

        Dim DtbRst As SqlDataReader = Nothing
        Dim Rw As TableRow
        Dim Cl As TableCell
        Dim lsSQL As String
        Dim NomTab As String
        Dim dDataIni As String
        Dim dDataFin As String
        Dim lsTitulo As String

        NomTab = Request.QueryString("NomTab")
        dDataIni = Request.QueryString("DataDe")
        dDataFin = Request.QueryString("DataAte")
        lsTitulo = ""

        '-- Cria a linha Cabeçalho com o título do relatório
        Rw = New TableRow
        Cl = New TableCell

        ' The title is built before the conversion below so it shows the dates as they were typed.
        lsTitulo = "Eventos: Período de " & dDataIni & " até " & dDataFin
        ' Reorders dd/mm/yyyy into yyyyMMdd by taking characters 7-10, 4-5 and 1-2; SQL Server
        ' reads that form the same way under any language setting.
        dDataIni = Mid$(dDataIni, 7, 4) & Mid$(dDataIni, 4, 2) & Mid$(dDataIni, 1, 2)
        dDataFin = Mid$(dDataFin, 7, 4) & Mid$(dDataFin, 4, 2) & Mid$(dDataFin, 1, 2)

        header_print.InnerText = lsTitulo

        '-- Cria o objeto Row Principal do cabeçalho do grid, já com as colunas.
        Dim rowHead As New TableRow
        rowHead.TableSection = TableRowSection.TableHeader

        Dim colHead As TableCell
        colHead = New TableCell
        colHead.Attributes.Add("class", "tblDetCab tbCenter")
        ' Column widths are 144, 120, 360, 96 and 96 pixels, 816 in all.
        colHead.Style.Add("width", Trim$(CStr(144)) & "px")
        colHead.Text = "Data"
        rowHead.Cells.Add(colHead)

        colHead = New TableCell
        colHead.Attributes.Add("class", "tblDetCab tbCenter")
        colHead.Style.Add("width", Trim$(CStr(120)) & "px")
        colHead.Text = "Operação"
        rowHead.Cells.Add(colHead)

        colHead = New TableCell
        colHead.Attributes.Add("class", "tblDetCab tbCenter")
        colHead.Style.Add("width", Trim$(CStr(360)) & "px")
        colHead.Text = "Descricao"
        rowHead.Cells.Add(colHead)

        colHead = New TableCell
        colHead.Attributes.Add("class", "tblDetCab tbCenter")
        colHead.Style.Add("width", Trim$(CStr(96)) & "px")
        colHead.Text = "Docto"
        rowHead.Cells.Add(colHead)

        colHead = New TableCell
        colHead.Attributes.Add("class", "tblDetCab tbCenter")
        colHead.Style.Add("width", Trim$(CStr(96)) & "px")
        colHead.Text = "Dispositivo"
        rowHead.Cells.Add(colHead)

        sprDetalhe.Rows.Add(rowHead)


        lsSQL = ""
        lsSQL = lsSQL & "SELECT "
        lsSQL = lsSQL & "   Data, "
        lsSQL = lsSQL & "   CodOpr, "
        lsSQL = lsSQL & "   Descricao, "
        lsSQL = lsSQL & "   CodDoc, "
        lsSQL = lsSQL & "   MachineName "
        lsSQL = lsSQL & "FROM "
        lsSQL = lsSQL & "   LogOperacao "
        lsSQL = lsSQL & "WHERE "
        ' Single quotes are doubled so each value stays inside its SQL string literal.
        lsSQL = lsSQL & "   CodTab =  '" & Replace(NomTab, "'", "''") & "' AND "
        lsSQL = lsSQL & "   Data   >= '" & Replace(dDataIni, "'", "''") & "' AND "
        ' Subtracting one day from Data makes the end date inclusive: a row at 15:00 on the end
        ' day becomes 15:00 the day before, below the end midnight, while a row at 00:00 the next
        ' day becomes exactly the end midnight and is excluded.
        lsSQL = lsSQL & "   dateadd(d, -1, Data ) < '" & Replace(dDataFin, "'", "''") & "' "
        lsSQL = lsSQL & "ORDER BY "
        lsSQL = lsSQL & "   Data DESC "

        Dim xx As Integer = 0

        If gSubOpenDynaset(vDbSys, lsSQL, DtbRst) Then
            Do While DtbRst.Read

                Rw = New TableRow
                Rw.Attributes.Add("class", "tdDetTd")
                ' xx counts the rows so tipo alternates: rows 0, 2 and 4 get 1, rows 1, 3 and 5
                ' get 2.
                If (xx Mod 2) = 0 Then
                    Rw.Attributes.Add("tipo", "1")
                Else
                    Rw.Attributes.Add("tipo", "2")
                End If
                xx = xx + 1

                Cl = New TableCell
                ' The date is shown as day/month/two-digit year with 24-hour time.
                Cl.Text = Format(gFunMostra(DtbRst, "Data", ""), "dd/MM/yy HH:mm")
                Cl.Style.Add("text-align", "left")
                Rw.Cells.Add(Cl)

                Cl = New TableCell
                ' Cell text is written as raw HTML, so the log fields are encoded before display.
                Cl.Text = Server.HtmlEncode(gFunMostra(DtbRst, "CodOpr", ""))
                Cl.Style.Add("text-align", "center")
                Rw.Cells.Add(Cl)

                Cl = New TableCell
                Cl.Text = Server.HtmlEncode(gFunMostra(DtbRst, "Descricao", ""))
                Cl.Style.Add("text-align", "left")
                Rw.Cells.Add(Cl)

                Cl = New TableCell
                Cl.Text = Server.HtmlEncode(gFunMostra(DtbRst, "CodDoc", ""))
                Cl.Style.Add("text-align", "left")
                Rw.Cells.Add(Cl)

                Cl = New TableCell
                Cl.Text = Server.HtmlEncode(gFunMostra(DtbRst, "MachineName", ""))
                Cl.Style.Add("text-align", "left")
                Rw.Cells.Add(Cl)

                sprDetalhe.Rows.Add(Rw)
            Loop

            DtbRst.Close()

        End If
    End Sub

#End Region

End Class

#End Region
