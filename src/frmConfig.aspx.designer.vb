Option Strict On
Option Explicit On


Partial Public Class frmConfig

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''PnlMain_Disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlMain_Disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UserID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivMenu_disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivMenu_disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''mnuConSal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnuConSal As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''mnuConSub control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnuConSub As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''mnuConTab control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnuConTab As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''mnuConUsu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnuConUsu As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''mnuConSer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnuConSer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''mnuConPro control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnuConPro As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''mnuCadCli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnuCadCli As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''gsCodUsuCxa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gsCodUsuCxa As Global.System.Web.UI.WebControls.HiddenField
End Class
