Option Strict On
Option Explicit On


Partial Public Class frmComissaoProf_content

    '''<summary>
    '''Controle Body.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents Body As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle form1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Controle ScriptManager1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''Controle UpdateProgress1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents UpdateProgress1 As Global.System.Web.UI.UpdateProgress

    '''<summary>
    '''Controle UpdatePanel1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''Controle header_print.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents header_print As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle PnlContent2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents PnlContent2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Controle Content_scroll.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents Content_scroll As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle Condicao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents Condicao As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle pnlErro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents pnlErro As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Controle lblErro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents lblErro As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Controle Timer1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo do arquivo de designer para mover-se o campo para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents Timer1 As Global.System.Web.UI.Timer
End Class
