' Runs a permission check once page initialization completes. When the session holds a user ID, it
' opens a connection using the session's database credentials and asks SEG_PegaHabSalao about
' "TABSAL". If the connection fails or permission is denied, the user is sent to the error page.
' Otherwise the user ID is copied into gsCodUsuCxa_tmp.
Imports System.Data.SqlClient

Partial Public Class Old_frmConSalao
    Inherits System.Web.UI.Page

    Private Sub frmConSalao_InitComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitComplete

        ' With no user ID in session, the check is skipped and only the final assignment runs.
        If Session("gsUserID") <> "" Then
            Dim Nomconx As New SqlConnection
            If gSubAbreDatabase(Session("UserDB"), Session("Password"), Nomconx) Then
                If Not (SEG_PegaHabSalao(Nomconx, Session("gsUserID"), "TABSAL")) Then
                    ' Closed before redirecting, since Response.Redirect ends the response.
                    Nomconx.Close()
                    Session("Message") = "Usuário sem permissão para fazer esta alteração"
                    Session("NotBack") = 1
                    Response.Redirect("/_erro/frmErro.aspx")
                    Exit Sub
                End If
                Nomconx.Close()
            Else
                Session("Message") = "Usuário sem permissão para fazer esta alteração"
                Session("NotBack") = 1
                Response.Redirect("/_erro/frmErro.aspx")
                Exit Sub
            End If
        End If
        gsCodUsuCxa_tmp.Value = Session("gsUserID")
    End Sub
End Class
