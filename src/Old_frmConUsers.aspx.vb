' Lets only a logged-in user holding the TABFUN right use this page; any other case stores a
' message and NotBack flag in session and redirects to the shared error page. It then shows or
' hides the password panel by the TABFUNSEN right and sets TABFUNHAB to "1" or "0" by the
' TABFUNHAB right.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

Public Class Old_frmConUsers
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' One connection object serves both checks; it is closed after the first and reopened
        ' through gSubAbreDatabase for the second.
        Dim cnSQL As New SqlConnection

        ' An empty session user ID takes the same error path as a refused right.
        If Session("gsUserID") <> "" Then
            If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnSQL) Then
                If SEG_PegaHabSalao(cnSQL, Session("gsUserID"), "TABFUN") Then
                    'AUTORIZADO
                    cnSQL.Close()
                Else
                    cnSQL.Close()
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
        Else
            Session("Message") = "Usuário sem permissão para fazer esta alteração"
            Session("NotBack") = 1
            Response.Redirect("/_erro/frmErro.aspx")
            Exit Sub
        End If

        ' If this reopen fails, no error is shown and the panel and TABFUNHAB stay as the markup
        ' defines them.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnSQL) Then
            If SEG_PegaHabSalao(cnSQL, Session("gsUserID"), "TABFUNSEN") Then
            Else
                ' Setting Visible to False keeps the password panel out of the rendered
                ' page entirely.
                PnlSenha.Visible = False
            End If

            If SEG_PegaHabSalao(cnSQL, Session("gsUserID"), "TABFUNHAB") Then
                TABFUNHAB.Value = "1"
            Else
                TABFUNHAB.Value = "0"
            End If

            cnSQL.Close()
        End If

    End Sub

End Class
