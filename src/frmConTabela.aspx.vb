Imports System.Data.SqlClient

Partial Public Class frmConTabela
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Open DB
        Dim ConnTrans As New SqlConnection

        If Session("gsUserID") <> "" Then
            If gSubAbreDatabase(Session("UserDB"), Session("Password"), ConnTrans) Then
                If Not SEG_PegaHabSalao(ConnTrans, Session("gsUserID"), "TAB") Then
                    ' Close before redirecting. Response.Redirect(url) ends the response, so
                    ' nothing after it in this method runs.
                    ConnTrans.Close()
                    Session("Message") = "Usuário sem permissão para fazer esta alteração"
                    Session("NotBack") = 1
                    Response.Redirect("/_erro/frmErro.aspx")
                    Exit Sub
                End If
                ConnTrans.Close()
            Else
                Session("Message") = "Usuário sem permissão para fazer esta alteração"
                Session("NotBack") = 1
                Response.Redirect("/_erro/frmErro.aspx")
                Exit Sub
            End If
        End If

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), ConnTrans) Then

            ' Val returns 0 for text that does not start with a number, so such a value also hides
            ' the accounting group section.
            If Val(gFunPegaParametroSQL(ConnTrans, "APP.prjConta", "0")) = 0 Then
                PnlGrupoServ_Contabil.Style.Add("display", "none")
            End If

            ' Each section is hidden only by CSS display:none. Its markup is still rendered. Each
            ' section has its own right code, separate from the "TAB" right checked above.
            If Not SEG_PegaHabSalao(ConnTrans, Session("gsUserID"), "TABCAR") Then
                PnlCargo.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(ConnTrans, Session("gsUserID"), "TABEST") Then
                PnlEstac.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(ConnTrans, Session("gsUserID"), "TABPRE") Then
                PnlTipoCli.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(ConnTrans, Session("gsUserID"), "TABCTA") Then
                PnlCtaBanco.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(ConnTrans, Session("gsUserID"), "TABCCC") Then
                PnlCarCredito.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(ConnTrans, Session("gsUserID"), "TABCCD") Then
                PnlCarDebito.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(ConnTrans, Session("gsUserID"), "TABFAM") Then
                PnlFamMaterial.Style.Add("display", "none")
            End If
            If Not SEG_PegaHabSalao(ConnTrans, Session("gsUserID"), "TABGRP") Then
                PnlGrpElradex.Style.Add("display", "none")
            End If

            ConnTrans.Close()
        End If

        gsCodUsuCxa_tmp.Value = Session("gsUserID")

        Master.SetSelMenu("mnuCon/mnuConTab")
    End Sub

End Class
