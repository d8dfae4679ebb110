Option Strict On
Option Explicit On


Partial Public Class welcome_register
    
    '''<summary>
    '''Controle form1.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''Controle ScriptManager1.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    
    '''<summary>
    '''Controle txtEMail.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents txtEMail As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Controle Val_txtEMail.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtEMail As Global.System.Web.UI.WebControls.CustomValidator
    
    '''<summary>
    '''Controle Val_txtEMailR.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtEMailR As Global.AjaxControlToolkit.ValidatorCalloutExtender
    
    '''<summary>
    '''Controle txtNomContato.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents txtNomContato As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Controle Val_txtNomContato.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtNomContato As Global.System.Web.UI.WebControls.CustomValidator
    
    '''<summary>
    '''Controle Val_txtNomContatoR.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtNomContatoR As Global.AjaxControlToolkit.ValidatorCalloutExtender
    
    '''<summary>
    '''Controle txtNomEmp.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents txtNomEmp As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Controle Val_txtNomEmp.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtNomEmp As Global.System.Web.UI.WebControls.CustomValidator
    
    '''<summary>
    '''Controle Val_txtNomEmpR.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtNomEmpR As Global.AjaxControlToolkit.ValidatorCalloutExtender
    
    '''<summary>
    '''Controle txtNumTel.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents txtNumTel As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Controle Val_txtNumTel.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtNumTel As Global.System.Web.UI.WebControls.CustomValidator
    
    '''<summary>
    '''Controle Val_txtNumTelR.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtNumTelR As Global.AjaxControlToolkit.ValidatorCalloutExtender
    
    '''<summary>
    '''Controle cmdIniciar.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents cmdIniciar As Global.System.Web.UI.WebControls.ImageButton
    
    '''<summary>
    '''Controle PnlLicenca.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents PnlLicenca As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''Controle lblLicenca.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents lblLicenca As Global.System.Web.UI.WebControls.Label
End Class
