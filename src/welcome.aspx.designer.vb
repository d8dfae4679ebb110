Option Strict On
Option Explicit On


Partial Public Class welcome
    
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
    '''Controle UpdatePanel1.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    
    '''<summary>
    '''Controle chkAgree.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents chkAgree As Global.System.Web.UI.WebControls.CheckBox
    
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
