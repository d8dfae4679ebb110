' Builds the report-selection page for closing figures. On load, a session without a user id is
' sent to the login page. Otherwise the page stores the encrypted user id, shows the user name and
' fills the date fields. Once a database connection opens, it adds to SelListagem only the report
' types whose permission codes SEG_PegaHabSalao grants this user, and it fills the professional
' and cashier lists for the current salon. Page_Load passes its open connection to both list
' fillers and closes it afterwards.
Imports System.Net.Dns
Imports System.Net.IPAddress
Imports System.Net.IPEndPoint
Imports System.Net.Sockets
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports System.Security.Cryptography
Imports System.text.RegularExpressions
Imports System.Math
Imports System.Data.SqlTypes
Imports System.Data.Sql
Imports System.Data.SqlClient

Partial Class frmFechamento
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Redirect with only a URL ends the response, so nothing below runs without a user id;
        ' urldest carries this page's path so login can return here.
        If Session("gsUserID") = "" Then
            Response.Redirect("../default.aspx?urldest=" & Server.UrlEncode("_report/frmFechamento.aspx"))
        End If

        gsCodUsuCxa.Value = Crypt(Session("gsUserID"), gWordCrypt)
        UserID.InnerHtml = Session("gsUserName")

        Dim DbSys As New System.Data.SqlClient.SqlConnection

        ' The defaults and the lists are written on the first request only, so a postback keeps
        ' what was typed and chosen (the lists come back from view state).
        If Not IsPostBack Then
            DataFat.Text = Format(Now, "dd/MM/yyyy")
            txtDataDe.Text = Format(Now, "dd/MM/yyyy")
            txtDataAte.Text = Format(Now, "dd/MM/yyyy")
            ' MesAno takes only month and year, unlike the three day-level date boxes above.
            MesAno.Text = Format(Now, "MM/yyyy")
        End If

        ' If the connection cannot be opened, the lists stay empty and the parameter fields below
        ' are left unset; Close only runs inside this branch.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), DbSys) Then
            Dim vSegCab As String
            vSegCab = Session("gsUserID")

            If Not IsPostBack Then
                ' Each permission code adds its own entries. FECPRODET and FECMES each add two.
                ' Every item's value is the report key and its text is what the user sees.
                If SEG_PegaHabSalao(DbSys, vSegCab, "FECDIA") Then
                    SelListagem.Items.Add(New ListItem("Resumo do dia - Salão", "FechaDia"))
                End If
                If SEG_PegaHabSalao(DbSys, vSegCab, "FECPRORES") Then
                    SelListagem.Items.Add(New ListItem("Resumo do dia - Profissional", "FechaDiaProf"))
                End If
                If SEG_PegaHabSalao(DbSys, vSegCab, "FECDIADET") Then
                    SelListagem.Items.Add(New ListItem("Analítico - Salão", "FechaDetalhe"))
                End If
                If SEG_PegaHabSalao(DbSys, vSegCab, "FECPRODET") Then
                    SelListagem.Items.Add(New ListItem("Analítico - Profissional", "FechaDetalheProf"))
                    SelListagem.Items.Add(New ListItem("Analítico - Ajudante", "FechaDetalheAjud"))
                End If

                If SEG_PegaHabSalao(DbSys, vSegCab, "FECPROPEN") Then
                    SelListagem.Items.Add(New ListItem("Relação de Pendura", "RelPendente"))
                End If
                If SEG_PegaHabSalao(DbSys, vSegCab, "FECMES") Then
                    SelListagem.Items.Add(New ListItem("Fechamento Mês - Salão", "FechaMes"))
                    SelListagem.Items.Add(New ListItem("Fechamento Mês - Profissional", "FechaMesProf"))
                End If
                mSubPreencheProf(DbSys)
                mSubPreencheCxa(DbSys)
            End If

            ' These run on every request, postbacks included, so the fields track current
            ' parameter values; Val turns non-numeric text into 0.
            gnParComVista.Value = Val(gFunPegaParametroSQL(DbSys, "gnParComVista", "0"))
            gnParRelComissao.Value = Val(gFunPegaParametroSQL(DbSys, "gnParRelComissao", "0"))
            gnFlaZen.Value = Val(gFunPegaParametroSQL(DbSys, "gnFlaZen", "0"))
            gnFechaCaixa.Value = IIf(gFechaCaixa, "1", "0")

            DbSys.Close()

        End If

    End Sub


    ''' <summary>
    ''' Lists users of the current salon enabled for activity CMDREC. DISTINCT keeps a user enabled
    ''' more than once to a single entry.
    ''' </summary>
    Sub mSubPreencheCxa(ByVal vDbSys As SqlConnection)

        Dim RdHist As SqlDataReader = Nothing

        Dim vSql As String = ""


        vSql = ""
        vSql = vSql + "SELECT DISTINCT "
        vSql = vSql + "   HICDFUNC.CODIGO,  "
        vSql = vSql + "   HICDFUNC.NOME "
        vSql = vSql + "FROM SegHabilCab "
        vSql = vSql + "     LEFT JOIN SegAtivCab "
        vSql = vSql + "        ON SegAtivCab.SeqReg  = SegHabilCab.SeqSer "
        vSql = vSql + "     LEFT JOIN HICDFUNC "
        vSql = vSql + "        ON HICDFUNC.CODIGO = SegHabilCab.CodUsu AND "
        vSql = vSql + "           HICDFUNC.SALAO = SegHabilCab.SALAO "
        vSql = vSql + "WHERE "
        vSql = vSql + "   SegAtivCab.CodAtv = 'CMDREC' AND "
        ' Apostrophes in the salon name are doubled so the quoted SQL literal stays closed.
        vSql = vSql + "   SegHabilCab.Salao  = '" & Replace(Trim(gSalaoCorr), "'", "''") & "'     "

        ' Clearing first keeps a repeat call from duplicating entries; "000" then marks the
        ' all-cashiers choice at the top.
        cboCaixa.Items.Clear()

        cboCaixa.Items.Add(New ListItem("<TODOS>", "000"))

        If gSubOpenDynaset(vDbSys, vSql, RdHist) Then
            Do While RdHist.Read()
                cboCaixa.Items.Add(New ListItem(gFunMostra(RdHist, "NOME", ""), gFunMostra(RdHist, "CODIGO", 0)))
            Loop
            RdHist.Close()
        End If
    End Sub

    ''' <summary>
    ''' Fills the professional list with staff whose FlagProf is 'P' in the current salon, sorted by
    ''' name, after the same "000" all-entry.
    ''' </summary>
    Sub mSubPreencheProf(ByVal vDbSys As SqlConnection)

        Dim RdHist As SqlDataReader = Nothing

        Dim vSql As String = ""

        vSql = ""
        vSql = vSql + "SELECT "
        vSql = vSql + "   Codigo, "
        vSql = vSql + "   Nome, "
        vSql = vSql + "   Cargo "
        vSql = vSql + "FROM "
        vSql = vSql + "   HICdFunc "
        vSql = vSql + "WHERE "
        vSql = vSql + "   SALAO = '" & Replace(Trim(gSalaoCorr), "'", "''") & "' AND "
        vSql = vSql + "   FlagProf = 'P' "
        vSql = vSql + "ORDER BY Nome "

        cboProfiss.Items.Clear()

        cboProfiss.Items.Add(New ListItem("<TODOS>", "000"))

        If gSubOpenDynaset(vDbSys, vSql, RdHist) Then
            Do While RdHist.Read()
                ' Rows with a blank name are skipped.
                If Trim(gFunMostra(RdHist, "NOME", "")) <> "" Then
                    ' The text is name plus the role in brackets, with only the role trimmed: name
                    ' "ABC" and role " MAN " give "ABC(MAN)".
                    cboProfiss.Items.Add(New ListItem(gFunMostra(RdHist, "NOME", "") + "(" + Trim(gFunMostra(RdHist, "Cargo", "")) + ")", gFunMostra(RdHist, "CODIGO", "")))
                End If
            Loop
            RdHist.Close()
        End If
    End Sub

End Class
