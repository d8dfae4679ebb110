Option Strict On
Option Explicit On


Partial Public Class frmConTabela

    '''<summary>
    '''PnlMain_Disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlMain_Disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtDesCartao control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDesCartao As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTxAdm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTxAdm As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTxAdmPre control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTxAdmPre As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboQtdPar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboQtdPar As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboCodCtaDep control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboCodCtaDep As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''SeqRegCCRE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SeqRegCCRE As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''NomTabCCRE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NomTabCCRE As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtCodGrupo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodGrupo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDescGrupo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDescGrupo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtOrdGrupo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOrdGrupo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PnlGrupoServ_Contabil control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlGrupoServ_Contabil As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CboColHisDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CboColHisDesc As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtCodSerNFE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodSerNFE As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtAliISS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAliISS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SeqRegGRUPO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SeqRegGRUPO As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''NomTabGRUPO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NomTabGRUPO As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''PnlCargo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlCargo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlCargo_content control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlCargo_content As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlEstac control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlEstac As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlTipoCli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlTipoCli As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlCtaBanco control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlCtaBanco As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlCarCredito control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlCarCredito As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlCarDebito control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlCarDebito As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlFamMaterial control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlFamMaterial As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlGrpElradex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlGrpElradex As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlGrpElradex_container control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlGrpElradex_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''gsCodUsuCxa_tmp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gsCodUsuCxa_tmp As Global.System.Web.UI.WebControls.HiddenField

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
