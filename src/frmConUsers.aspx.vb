' Guards the page on load: without a session user ID, a database that opens, or the "TABFUN"
' permission, it sets an error message and redirects to the error page. It then reopens the same
' connection object to hide the password panel unless "TABFUNSEN" is granted, and to record
' "TABFUNHAB" as "0" or "1".
Imports System.Data.SqlClient

Partial Public Class frmConUsers
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim oData As New SqlClient.SqlConnection
        If Session("gsUserID") <> "" Then
            If gSubAbreDatabase(CStr(Session("UserDB")), CStr(Session("Password")), oData) = True Then
                If SEG_PegaHabSalao(oData, CStr(Session("gsUserID")), "TABFUN") = False Then
                    oData.Close()
                    Session("Message") = "Usuário sem permissão para fazer esta alteração"
                    Session("NotBack") = 1
                    Response.Redirect("/_erro/frmErro.aspx")
                    Exit Sub
                Else
                    oData.Close()
                End If
            Else
                Session("Message") = "Usuário sem permissão para fazer esta alteração"
                Session("NotBack") = 1
                Response.Redirect("/_erro/frmErro.aspx")
                Exit Sub
            End If
        Else
            Session("Message") = "Usuário sem permissão para fazer esta alteração"
            Session("NotBack") = 1
            Response.Redirect("/_erro/frmErro.aspx")
            Exit Sub
        End If

        ' Reopening is needed because every path that reaches here closed oData. If this open
        ' fails, the panel stays visible and TABFUNHAB keeps its markup value.
        If gSubAbreDatabase(CStr(Session("UserDB")), CStr(Session("Password")), oData) = True Then
            If SEG_PegaHabSalao(oData, CStr(Session("gsUserID")), "TABFUNSEN") = False Then
                Me.PnlSenha.Style.Add("visibility", "hidden")
            End If

            If SEG_PegaHabSalao(oData, CStr(Session("gsUserID")), "TABFUNHAB") = False Then
                Me.TABFUNHAB.Value = "0"
            Else
                Me.TABFUNHAB.Value = "1"
            End If
            oData.Close()
        End If

        ' Runs even when the second open fails.
        Me.Master.SetSelMenu("mnuCon/mnuConUsu")

    End Sub
End Class
