Option Strict On
Option Explicit On


Partial Public Class welcome_instrucao
    
    '''<summary>
    '''Controle form1.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''Controle lblMyIP.
    '''</summary>
    '''<remarks>
    '''Campo auto-gerado.
    '''Para modificar, mover a declaração de campo a partir do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents lblMyIP As Global.System.Web.UI.WebControls.Label
    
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
