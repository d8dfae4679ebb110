Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Public Class frmEstatistica
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing session value is Nothing, which equals "" in this comparison, so it redirects
        ' too; Redirect ends the request, so nothing below runs for a visitor who is not logged
        ' in.
        If Session.Item("gsUserID") = "" Then
            Response.Redirect("../default.aspx?urldest=" & Server.UrlEncode("_report/frmEstatistica.aspx"))
        End If
        ' The user ID reaches the page only in encrypted form, keyed with gWordCrypt.
        gsCodUsuCxa.Value = Crypt(Session.Item("gsUserID"), gWordCrypt)
        UserID.InnerHtml = Session.Item("gsUserName")
        Dim dbSys As New SqlConnection()
        ' These defaults are written on the first request only, so a postback keeps what was
        ' typed; day/month order in the text.
        If Not IsPostBack Then
            DataFat.Text = Format(Now, "dd/MM/yyyy")
            txtDataDe.Text = Format(Now, "dd/MM/yyyy")
            txtDataAte.Text = Format(Now, "dd/MM/yyyy")
            MesAno.Text = Format(Now, "MM/yyyy")
            txtAno.Text = Format(Now, "yyyy")
        End If
        ' If the database can't be opened, the lists and hidden parameter fields are left unset.
        If gSubAbreDatabase(Session.Item("UserDB"), Session.Item("Password"), dbSys) = True Then
            Dim Usuario As String
            Usuario = Session.Item("gsUserID")
            ' Only users granted LISESTAT get report options; for others SelListagem stays empty.
            ' The lists are filled on the first request; a postback gets them back from view state.
            If Not IsPostBack Then
                If SEG_PegaHabSalao(dbSys, Usuario, "LISESTAT") = True Then
                    SelListagem.Items.Add(New System.Web.UI.WebControls.ListItem("Estatística - Clientes", "EstCli"))
                    SelListagem.Items.Add(New System.Web.UI.WebControls.ListItem("Estatística - Serviços", "EstSer"))
                    SelListagem.Items.Add(New System.Web.UI.WebControls.ListItem("Estatística - Horário", "EstHor"))
                    SelListagem.Items.Add(New System.Web.UI.WebControls.ListItem("Estatística - Clientes X Mês", "EstCliMes"))
                    SelListagem.Items.Add(New System.Web.UI.WebControls.ListItem("Estatística - Serviços X Mês", "EstSerMes"))
                    SelListagem.Items.Add(New System.Web.UI.WebControls.ListItem("Estatística - Horário X Mês", "EstHorMes"))
                End If
                mSubPreencheProf(dbSys)
                mSubPreencheCxa(dbSys)
            End If

            ' Val reads the leading digits of the stored text and gives 0 when there are none, so
            ' "12abc" becomes 12.
            gnParComVista.Value = Val(gFunPegaParametroSQL(dbSys, "gnParComVista", "0"))
            gnParRelComissao.Value = Val(gFunPegaParametroSQL(dbSys, "gnParRelComissao", "0"))
            gnFlaZen.Value = Val(gFunPegaParametroSQL(dbSys, "gnFlaZen", "0"))
            ' The boolean gFechaCaixa is sent to the page as the text "1" or "0".
            gnFechaCaixa.Value = IIf(gFechaCaixa, "1", "0")

            dbSys.Close()
        End If

    End Sub

    Sub mSubPreencheCxa(ByVal vDbSys As SqlConnection)
        Dim rsSeg As SqlDataReader = Nothing

        Dim SQL As String

        SQL = ""
        SQL += "SELECT DISTINCT "
        SQL += "   HICDFUNC.CODIGO,  "
        SQL += "   HICDFUNC.NOME "
        SQL += "FROM SegHabilCab "
        SQL += "     LEFT JOIN SegAtivCab "
        SQL += "        ON SegAtivCab.SeqReg  = SegHabilCab.SeqSer "
        SQL += "     LEFT JOIN HICDFUNC "
        SQL += "        ON HICDFUNC.CODIGO = SegHabilCab.CodUsu AND "
        SQL += "           HICDFUNC.SALAO = SegHabilCab.SALAO "
        SQL += "WHERE "
        ' Only users with a habilitation row tied to the CMDREC activity are listed; DISTINCT
        ' keeps a user with several such rows from appearing twice.
        SQL += "   SegAtivCab.CodAtv = 'CMDREC' AND "
        ' Quotes are doubled so a salon code holding an apostrophe stays inside the SQL literal.
        SQL += "   SegHabilCab.Salao  = '" + Replace(Trim(gSalaoCorr), "'", "''") + "'     "

        Me.cboCaixa.Items.Clear()
        Me.cboCaixa.Items.Add(New System.Web.UI.WebControls.ListItem("<TODOS>", "000"))

        If gSubOpenDynaset(vDbSys, SQL, rsSeg) = True Then
            While rsSeg.Read

                ' A null CODIGO falls back to 0 as the item value.
                Me.cboCaixa.Items.Add(New System.Web.UI.WebControls.ListItem(gFunMostra(rsSeg, "NOME", ""), gFunMostra(rsSeg, "CODIGO", 0)))

            End While
            rsSeg.Close()
        End If

    End Sub
    Sub mSubPreencheProf(ByVal vDbSys As SqlConnection)
        Dim rsLan As SqlDataReader = Nothing


        Dim SQL As String

        SQL = ""
        SQL += "SELECT "
        SQL += "   Codigo, "
        SQL += "   Nome, "
        SQL += "   Cargo "
        SQL += "FROM "
        SQL += "   HICdFunc "
        SQL += "WHERE "
        SQL += "   SALAO = '" + Replace(Trim(gSalaoCorr), "'", "''") + "' AND "
        ' Only staff flagged 'P' in the current salon are listed, sorted by name.
        SQL += "   FlagProf = 'P' "
        SQL += "ORDER BY Nome "


        Me.cboProfiss.Items.Clear()
        Me.cboProfiss.Items.Add(New System.Web.UI.WebControls.ListItem("<TODOS>", "000"))

        If gSubOpenDynaset(vDbSys, SQL, rsLan) = True Then
            While rsLan.Read
                ' Rows whose name is blank after trimming are skipped; only Cargo is trimmed in
                ' the text, so Nome "X" with Cargo " Y " shows as "X(Y)".
                If Trim(gFunMostra(rsLan, "NOME", "")) <> "" Then
                    Me.cboProfiss.Items.Add(New System.Web.UI.WebControls.ListItem((gFunMostra(rsLan, "NOME", "") + "(") + Trim(gFunMostra(rsLan, "Cargo", "")) + ")", gFunMostra(rsLan, "CODIGO", "")))
                End If
            End While
            rsLan.Close()
        End If

    End Sub
End Class
