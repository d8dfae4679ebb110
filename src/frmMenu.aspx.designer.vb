Option Strict On
Option Explicit On

Partial Public Class frmMenu

    '''<summary>
    '''Controle frmMenu.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents frmMenu As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Controle imgLogin.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents imgLogin As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Controle UserID.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents UserID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle mnu_Comanda.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents mnu_Comanda As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle mnu_Agenda.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents mnu_Agenda As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle mnu_TerProf.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents mnu_TerProf As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle mnu_Fecha.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents mnu_Fecha As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle mnu_Lista.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents mnu_Lista As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle mnu_Estat.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents mnu_Estat As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle mnu_Config.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents mnu_Config As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle PnlLicenca.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents PnlLicenca As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle lblLicenca.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração de campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents lblLicenca As Global.System.Web.UI.WebControls.Label
End Class
