' Code-behind whose load handler is empty, so the page does no server-side work.
Partial Public Class frmConfigMenu
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
