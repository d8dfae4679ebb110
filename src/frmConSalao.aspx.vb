Imports System.Data.OleDb
Imports System.Data.SqlClient
Public Class frmConSalao
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' With no gsUserID in the session the permission check below is skipped and the page goes
    ''' straight to menu selection.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("gsUserID") <> "" Then
            Dim Y As New SqlConnection
            If modDB.gSubAbreDatabase(Session("UserDB"), Session("Password"), Y) Then
                ' Access depends on SEG_PegaHabSalao for the "TABSAL" key, and the connection is
                ' closed first because Response.Redirect stops the page before later lines run.
                If Not modDB.SEG_PegaHabSalao(Y, Session("gsUserID"), "TABSAL") Then
                    Y.Close()
                    Session("Message") = "Usuário sem permissão para fazer esta alteração"
                    Session("NotBack") = 1
                    Response.Redirect("/_erro/frmErro.aspx")
                    Exit Sub
                End If
                Y.Close()
            Else
                ' A database that cannot be opened is handled the same as missing permission, with
                ' the same message and NotBack flag.
                Session("Message") = "Usuário sem permissão para fazer esta alteração"
                Session("NotBack") = 1
                Response.Redirect("/_erro/frmErro.aspx")
                Exit Sub
            End If
        End If
        Master.SetSelMenu("mnuCon/mnuConSal")

        ' The value may be blank when no user ID is in the session.
        gsCodUsuCxa_tmp.Value = Session("gsUserID")
    End Sub

End Class
