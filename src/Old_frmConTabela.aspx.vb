' Controls access to a table-maintenance page and hides the panels the user may not use. When the
' session holds a user ID, the page first checks the "TAB" code and, on False, sends the user to
' the error page with a message. It then reopens the same connection and hides each panel whose
' own code check fails. Last, it copies the user ID into a hidden field.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic

Partial Class Old_frmConTabela
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' One connection object serves both blocks, so it is closed after the first and reopened
        ' in the second.
        Dim cnInner As New SqlConnection

        ' Verificar Permissão de Usuário Ativo
        If Session("gsUserID") <> "" Then
            ' If the database will not open, the "TAB" check is skipped and the page goes on
            ' loading.
            If modDB.gSubAbreDatabase(Session("UserDB"), Session("Password"), cnInner) Then
                If modDB.SEG_PegaHabSalao(cnInner, Session("gsUserID"), "TAB") = False Then
                    cnInner.Close()
                    ' The message and the NotBack flag go into the session because the error page
                    ' is on a different request.
                    Session("Message") = "Usuário sem permissão para fazer esta alteração"
                    Session("NotBack") = 1
                    Response.Redirect("/_erro/frmErro.aspx")

                    Exit Sub
                End If
                cnInner.Close()
            End If

        End If

        ' Esconder os painéis
        If modDB.gSubAbreDatabase(Session("UserDB"), Session("Password"), cnInner) Then

            ' Val turns the parameter text into a number, and the default "0" gives 0 when the
            ' parameter is absent, so "0", an absent parameter or non-numeric text all hide the
            ' accounting panel.
            If Val(modDB.gFunPegaParametroSQL(cnInner, "APP.prjConta", "0")) = 0 Then
                PnlGrupoServ_Contabil.Style.Add("display", "none")
            End If

            ' Each code check hides only its own panel, so a user may see any mix of the panels.
            If modDB.SEG_PegaHabSalao(cnInner, Session("gsUserID"), "TABCAR") = False Then
                PnlCargo.Style.Add("display", "none")

            End If

            If modDB.SEG_PegaHabSalao(cnInner, Session("gsUserID"), "TABEST") = False Then
                PnlEstac.Style.Add("display", "none")

            End If

            If modDB.SEG_PegaHabSalao(cnInner, Session("gsUserID"), "TABPRE") = False Then
                PnlTipoCli.Style.Add("display", "none")
            End If

            If modDB.SEG_PegaHabSalao(cnInner, Session("gsUserID"), "TABCTA") = False Then
                PnlCtaBanco.Style.Add("display", "none")
            End If


            If modDB.SEG_PegaHabSalao(cnInner, Session("gsUserID"), "TABCCC") = False Then
                PnlCarCredito.Style.Add("display", "none")
            End If

            If modDB.SEG_PegaHabSalao(cnInner, Session("gsUserID"), "TABCCD") = False Then
                PnlCarDebito.Style.Add("display", "none")
            End If


            If modDB.SEG_PegaHabSalao(cnInner, Session("gsUserID"), "TABFAM") = False Then
                PnlFamMaterial.Style.Add("display", "none")

            End If

            If modDB.SEG_PegaHabSalao(cnInner, Session("gsUserID"), "TABGRP") = False Then
                PnlGrpElradex.Style.Add("display", "none")


            End If

            cnInner.Close()
        End If

        ' This runs on every load, postbacks included, and also when the session user ID is empty.
        gsCodUsuCxa_tmp.Value = Session("gsUserID")

    End Sub
End Class
