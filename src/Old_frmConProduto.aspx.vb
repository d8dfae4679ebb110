' Code-behind for a web page whose load handler runs no code.
Partial Public Class Old_frmConProduto
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
