' Builds a client-query page. Each load highlights a menu entry and gives four address lookup
' controls a postal-code database connection string taken from app settings. Then, if the salon
' database opens with the session's credentials, it fills a professional dropdown and a panel of
' service-group checkboxes. Both fill methods use the one connection that Page_Load opens, so they
' must run after it opens and before Page_Load closes it.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Configuration

Partial Class frmConCliente
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Master.SetSelMenu("mnuCad/mnuCadCli")

        Dim xConnect_CEP = ""
        ' A UserID_CEP of "WinMode" selects a local SQL Express file attached with Windows
        ' authentication; otherwise a server login is built only when ServerName_CEP is non-empty.
        If ConfigurationManager.AppSettings("UserID_CEP").Trim() = "WinMode" Then
            xConnect_CEP = "data source=.\SQLEXPRESS;Integrated Security=SSPI;" & _
                "AttachDBFilename=|DataDirectory|\CEP_Data.MDF;" & _
                "User Instance=true"
        ElseIf ConfigurationManager.AppSettings("ServerName_CEP").Trim <> "" Then
            ' The stored password goes through modGL.Decrypt with modGL.gWordCrypt before it is
            ' placed in the connection string.
            xConnect_CEP = "server=" & ConfigurationManager.AppSettings("ServerName_CEP").Trim & ";User ID=" & ConfigurationManager.AppSettings("UserID_CEP").Trim & ";Password=" & modGL.Decrypt(ConfigurationManager.AppSettings("Password_CEP").Trim, modGL.gWordCrypt) & ";database=" & ConfigurationManager.AppSettings("DataBaseName_CEP").Trim & ""
        End If

        If xConnect_CEP <> "" Then
            Me.txtESTADO.Connection = xConnect_CEP
            Me.txtCIDADE.Connection = xConnect_CEP
            Me.txtBAIRRO.Connection = xConnect_CEP
            Me.txtENDERECO.Connection = xConnect_CEP
        Else
            ' When neither setting branch applies, the controls are given an empty connection
            ' string.
            Me.txtESTADO.Connection = ""
            Me.txtCIDADE.Connection = ""
            Me.txtBAIRRO.Connection = ""
            Me.txtENDERECO.Connection = ""
        End If
        ' The client-side handler gets the client IDs of the four address fields and the CEP
        ' field, so renaming those controls breaks it.
        Me.txtENDERECO.onChange = "txtENDERECO_change('txtESTADO', 'txtCIDADE', 'txtBAIRRO', 'txtENDERECO', 'txtCEP');"

        Dim xDbSalao As New SqlConnection
        ' This runs on postbacks too, which matters because the service checkboxes are added
        ' dynamically and must be recreated on every request to exist when the page posts back.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), xDbSalao) Then
            mSubPreencheProf(xDbSalao)
            mSubPreencheServ(xDbSalao)
            xDbSalao.Close()
        End If
    End Sub

    Sub mSubPreencheProf(ByVal vDbSys As SqlConnection)
        Dim DbLocal As SqlDataReader = Nothing
        Dim vSql As String = ""

        vSql = ""
        vSql = vSql + "SELECT "
        vSql = vSql + "   Codigo, "
        vSql = vSql + "   Nome, "
        vSql = vSql + "   Cargo "
        vSql = vSql + "FROM "
        vSql = vSql + "   HICdFunc "
        vSql = vSql + "WHERE "
        ' Single quotes are doubled so the value stays inside the SQL literal, e.g. O'Neil becomes
        ' O''Neil.
        vSql = vSql + "   SALAO = '" & Replace(Trim(gSalaoCorr), "'", "''") & "' AND "
        vSql = vSql + "   FlagProf = 'P' "
        vSql = vSql + "ORDER BY Nome "
        ' The current choice is saved before the list is cleared so it can be selected again after
        ' refilling.
        Dim xSelProf As String = Me.cboProfiss.SelectedValue
        Me.cboProfiss.Items.Clear()

        ' "000" is the all-professionals entry and always comes first.
        Me.cboProfiss.Items.Add(New ListItem("<TODOS>", "000"))
        If gSubOpenDynaset(vDbSys, vSql, DbLocal) Then
            While DbLocal.Read
                ' Rows with a blank name are skipped; the text is the reformatted name followed by
                ' the position in parentheses.
                If Trim(gFunMostra(DbLocal, "NOME", "")) <> "" Then
                    Me.cboProfiss.Items.Add(New ListItem(gFunLowCaseNome(gFunMostra(DbLocal, "NOME", "")) & "(" & Trim(gFunMostra(DbLocal, "Cargo", "")) & ")", gFunMostra(DbLocal, "CODIGO", "")))
                End If
            End While
            DbLocal.Close()
        End If
        If Me.cboProfiss.Items.FindByValue(xSelProf) IsNot Nothing Then
            Me.cboProfiss.SelectedValue = xSelProf
        End If
    End Sub

    Sub mSubPreencheServ(ByVal vDbSys As SqlConnection)
        Dim DbLocal As SqlDataReader = Nothing
        Dim vSql As String = ""

        vSql = ""
        vSql = vSql + "SELECT "
        vSql = vSql + "   CODGRP, "
        vSql = vSql + "   DESGRP "
        vSql = vSql + "FROM "
        vSql = vSql + "   TabGrpElradex "
        vSql = vSql + "ORDER BY DESGRP "

        If gSubOpenDynaset(vDbSys, vSql, DbLocal) Then
            While DbLocal.Read
                Dim xContainer As New HtmlGenericControl("div")
                Dim xInput As New HtmlInputCheckBox
                xInput.ID = "CheckServ_" + gFunMostra(DbLocal, "CODGRP", "")
                xInput.Value = gFunMostra(DbLocal, "CODGRP", "")
                ' A static client ID keeps the ID as "CheckServ_" plus the group code (e.g.
                ' CheckServ_12), matching the name and the label's for attribute.
                xInput.ClientIDMode = System.Web.UI.ClientIDMode.Static
                xInput.Name = "CheckServ_" + gFunMostra(DbLocal, "CODGRP", "")
                xContainer.Controls.Add(xInput)
                Dim xLabel As New HtmlGenericControl("label")
                xLabel.Attributes.Add("for", "CheckServ_" + gFunMostra(DbLocal, "CODGRP", ""))
                xLabel.InnerHtml = gFunLowCaseNome(gFunMostra(DbLocal, "DESGRP", ""))
                xContainer.Controls.Add(xLabel)
                Me.PnlSelServico_container.Controls.Add(xContainer)
            End While
            ' Only the reader is closed; Page_Load closes the shared connection.
            DbLocal.Close()
        End If
    End Sub

End Class
