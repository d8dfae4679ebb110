' Shows the server's first resolved IP address when the page loads, and sends the user to the
' site's start page when the image button is clicked.
Imports System.Net

Public Class welcome_instrucao
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim strHostName As String
        Dim strIPAddress As String
        strHostName = System.Net.Dns.GetHostName()
        ' Only the first address in the host's list is shown, so a host with several addresses
        ' displays just one.
        strIPAddress = System.Net.Dns.GetHostByName(strHostName).AddressList(0).ToString
        lblMyIP.Text = strIPAddress


    End Sub

    Protected Sub cmdIniciar_Click1(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdIniciar.Click

        ' vai para tela inicial
        Response.Redirect("../default.aspx")

    End Sub
End Class
