Partial Public Class Old_frmConProduto

    '''<summary>
    '''frmConServico control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmConServico As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''PnlMain_Disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlMain_Disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''cboGrupo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboGrupo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtCodigo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodigo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtResumido control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtResumido As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEspecifica control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEspecifica As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPreco control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPreco As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrMax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrMax As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrMin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrMin As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrEstac control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrEstac As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SeqRegServ control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SeqRegServ As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''NomTabServ control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NomTabServ As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''PnlProduto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlProduto As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlServico_content control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlServico_content As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
