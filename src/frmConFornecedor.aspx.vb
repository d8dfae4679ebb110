' Selects the mnuCad/mnuCadFor item in the master page's menu on each load.
Partial Public Class frmConFornecedor
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Master.SetSelMenu("mnuCad/mnuCadFor")

    End Sub

End Class
