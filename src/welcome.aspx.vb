Imports System.Management
Imports System.Web.UI

Public Class welcome
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Without the chkAgree tick the user stays on this page. A new GUID key per click keeps each
    ''' alert registration distinct, so repeated clicks each show it.
    ''' </summary>
    Protected Sub cmdIniciar_Click(sender As Object, e As System.EventArgs) Handles cmdIniciar.Click


        ' se não estiver checado aviso e cancela
        If Not chkAgree.Checked Then
            ' exibe o aviso
            ScriptManager.RegisterStartupScript(Me.UpdatePanel1, GetType(UpdatePanel), Guid.NewGuid.ToString(), "alert('Não foi selecionado o aceite de termos e condições');", True)

            ' cancela
            Exit Sub
        End If


        ' segue para o dados de cadastro
        Response.Redirect("welcome_register.aspx")


    End Sub


End Class
