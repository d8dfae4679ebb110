Option Strict On
Option Explicit On


Partial Public Class frmConProduto

    '''<summary>
    '''PnlMain_Disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlMain_Disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtCodPrd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodPrd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCodInterno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodInterno As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''getCod_Prd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents getCod_Prd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCodFam control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodFam As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''getDescricao control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents getDescricao As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''getDescr_Det control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents getDescr_Det As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''GetUN control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetUN As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''getPreco_Vend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents getPreco_Vend As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''getPreco_Func control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents getPreco_Func As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPerICMS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPerICMS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''getPreco_Comp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents getPreco_Comp As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPerIPI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPerIPI As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtQtdIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtQtdIni As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtQtdeMin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtQtdeMin As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtQtdeMax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtQtdeMax As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SeqRegServ control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SeqRegServ As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''PnlProduto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlProduto As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''cboView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboView As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtBusca control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBusca As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboCodFam control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboCodFam As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''PnlProduto_content control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlProduto_content As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Master property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Public Shadows ReadOnly Property Master() As garroTo.frmConfig1
        Get
            Return CType(MyBase.Master, garroTo.frmConfig1)
        End Get
    End Property
End Class
