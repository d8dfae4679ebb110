' Gates this page on the logged-in user's rights and sets which of its panels are shown. Page_Load
' first checks the "TAB" permission and sends the user to the error page with a message if that
' check or the database open fails. It then reopens the same connection to hide panels, one by a
' configuration parameter and eight by their own permission codes. Last, it copies the session
' user ID onto the page and selects the menu entry.
Imports System.Data.SqlClient

Partial Public Class frmConTabela
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Open DB
        Dim SqlDB As New SqlConnection

        ' The permission check runs only when a user ID is in session; with none, loading goes
        ' straight on to the panel setup.
        If Session("gsUserID") <> "" Then
            If gSubAbreDatabase(Session("UserDB"), Session("Password"), SqlDB) Then
                If Not SEG_PegaHabSalao(SqlDB, Session("gsUserID"), "TAB") Then
                    SqlDB.Close()
                    Session("Message") = "Usuário sem permissão para fazer esta alteração"
                    Session("NotBack") = 1
                    Response.Redirect("/_erro/frmErro.aspx")
                    Exit Sub
                End If
                SqlDB.Close()
            Else
                Session("Message") = "Usuário sem permissão para fazer esta alteração"
                Session("NotBack") = 1
                Response.Redirect("/_erro/frmErro.aspx")
                Exit Sub
            End If
        End If

        ' The connection closed after the check is opened again here; if it cannot be opened, no
        ' panel is hidden.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), SqlDB) Then

            ' Val turns a missing or non-numeric parameter into 0, so with the default "0" the
            ' accounting panel is hidden.
            If Val(gFunPegaParametroSQL(SqlDB, "APP.prjConta", "0")) = 0 Then
                PnlGrupoServ_Contabil.Style.Add("display", "none")
            End If

            ' Each panel is hidden through its CSS display style rather than removed, so it is
            ' still rendered but not visible.
            If Not SEG_PegaHabSalao(SqlDB, Session("gsUserID"), "TABCAR") Then
                PnlCargo.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(SqlDB, Session("gsUserID"), "TABEST") Then
                PnlEstac.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(SqlDB, Session("gsUserID"), "TABPRE") Then
                PnlTipoCli.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(SqlDB, Session("gsUserID"), "TABCTA") Then
                PnlCtaBanco.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(SqlDB, Session("gsUserID"), "TABCCC") Then
                PnlCarCredito.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(SqlDB, Session("gsUserID"), "TABCCD") Then
                PnlCarDebito.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(SqlDB, Session("gsUserID"), "TABFAM") Then
                PnlFamMaterial.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(SqlDB, Session("gsUserID"), "TABGRP") Then
                PnlGrpElradex.Style.Add("display", "none")
            End If

            SqlDB.Close()
        End If

        gsCodUsuCxa_tmp.Value = Session("gsUserID")

        Master.SetSelMenu("mnuCon/mnuConTab")
    End Sub

End Class
