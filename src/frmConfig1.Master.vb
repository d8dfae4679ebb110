' Master page that, on each load, requires a logged-in session and enables or disables DivMenu
' items by the user's rights. An empty gsUserID redirects to ../default.aspx. Otherwise the
' encrypted user ID goes into gsCodUsuCxa and the user name into UserID. One connection, opened
' with the session's UserDB and Password, serves seven SEG_PegaHabSalao checks, each code mapped
' to one item path (for example TABFOR to mnuCad/mnuCadFor). Finally closes the connection even if
' a check throws, and if the connection does not open, the items keep their markup state. Content
' pages call SetSelMenu with a value path to highlight their item, and that path must exist in
' DivMenu.
Partial Public Class frmConfig1
    Inherits System.Web.UI.MasterPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim cn As SqlClient.SqlConnection

        If Session("gsUserID") = "" Then
            Response.Redirect("../default.aspx")
            Exit Sub
        End If

        ' Inicializa as variaveis Hidden
        gsCodUsuCxa.Value = Crypt(Session("gsUserID"), gWordCrypt)
        UserID.InnerHtml = Session("gsUserName")


        cn = New SqlClient.SqlConnection()
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cn) Then
            Try
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABSAL") Then
                DivMenu.FindItem("mnuCon/mnuConSal").Enabled = True
            Else
                DivMenu.FindItem("mnuCon/mnuConSal").Enabled = False
            End If
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TAB") Then
                DivMenu.FindItem("mnuCon/mnuConTab").Enabled = True
            Else
                DivMenu.FindItem("mnuCon/mnuConTab").Enabled = False
            End If
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABFUN") Then
                DivMenu.FindItem("mnuCon/mnuConUsu").Enabled = True
            Else
                DivMenu.FindItem("mnuCon/mnuConUsu").Enabled = False
            End If
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABSER") Then
                DivMenu.FindItem("mnuCon/mnuConSer").Enabled = True
            Else
                DivMenu.FindItem("mnuCon/mnuConSer").Enabled = False
            End If
            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABPRO") Then
                DivMenu.FindItem("mnuCon/mnuConPro").Enabled = True
            Else
                DivMenu.FindItem("mnuCon/mnuConPro").Enabled = False
            End If

            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABFOR") Then
                DivMenu.FindItem("mnuCad/mnuCadFor").Enabled = True
            Else
                DivMenu.FindItem("mnuCad/mnuCadFor").Enabled = False
            End If

            If SEG_PegaHabSalao(cn, Session("gsUserID"), "TABCLI") Then
                DivMenu.FindItem("mnuCad/mnuCadCli").Enabled = True
            Else
                DivMenu.FindItem("mnuCad/mnuCadCli").Enabled = False
            End If

            Finally
            cn.Close()
            End Try
        End If

    End Sub

    Public Sub SetSelMenu(vNomeMenu As String)

        DivMenu.FindItem(vNomeMenu).Selected = True

    End Sub

End Class
