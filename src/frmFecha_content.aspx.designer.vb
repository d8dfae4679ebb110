Option Strict On
Option Explicit On


Partial Public Class frmFecha_content
    
    '''<summary>
    '''Controle Body.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents Body As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''Controle form1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''Controle ScriptManager1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    
    '''<summary>
    '''Controle UpdateProgress1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents UpdateProgress1 As Global.System.Web.UI.UpdateProgress
    
    '''<summary>
    '''Controle UpdatePanel1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    
    '''<summary>
    '''Controle header_print.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents header_print As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''Controle PnlContent2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents PnlContent2 As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''Controle SayTotalVenda.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalVenda As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalProduto.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalProduto As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalServico.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalServico As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalEstac.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalEstac As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotCheque.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotCheque As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotChequePre.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotChequePre As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotChequeEle.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotChequeEle As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotCartao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotCartao As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotDeposito.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotDeposito As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalCR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalCR As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalDolar.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalDolar As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalRecebido.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalRecebido As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotCaixinha.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotCaixinha As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalCortesia.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalCortesia As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalPreVenda.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalPreVenda As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalCaixaCR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalCaixaCR As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalCaixaDB.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalCaixaDB As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayTotalGeral.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayTotalGeral As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle lblDiferenca.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents lblDiferenca As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayDiferenca.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayDiferenca As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle lblDescSalao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents lblDescSalao As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle SayVlrSalao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents SayVlrSalao As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle sprEstat_head.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents sprEstat_head As Global.System.Web.UI.HtmlControls.HtmlTable
    
    '''<summary>
    '''Controle sprEstat.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents sprEstat As Global.System.Web.UI.HtmlControls.HtmlTable
    
    '''<summary>
    '''Controle BotGraf1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents BotGraf1 As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''Controle BotGraf2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents BotGraf2 As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''Controle BotGraf3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents BotGraf3 As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''Controle sprCartao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents sprCartao As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''Controle sprDetalhe.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents sprDetalhe As Global.System.Web.UI.WebControls.Table
    
    '''<summary>
    '''Controle Condicao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents Condicao As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''Controle pnlErro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents pnlErro As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''Controle lblErro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents lblErro As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Controle Timer1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar movido a declaração de campo do arquivo de designer para o arquivo code-behind.
    '''</remarks>
    Protected WithEvents Timer1 As Global.System.Web.UI.Timer
End Class
