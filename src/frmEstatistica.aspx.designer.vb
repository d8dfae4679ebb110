Option Strict On
Option Explicit On


Partial Public Class frmEstatistica

    '''<summary>
    '''Controle form1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Controle ToolkitScriptManager1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents ToolkitScriptManager1 As Global.AjaxControlToolkit.ToolkitScriptManager

    '''<summary>
    '''Controle imgLogo.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents imgLogo As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Controle UserID.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents UserID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle DivTitulo.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents DivTitulo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle div1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle SelListagem.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents SelListagem As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle divFilDtaFat.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents divFilDtaFat As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle DataFat.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents DataFat As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle divFilMesAno.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents divFilMesAno As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle MesAno.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents MesAno As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle divFilAno.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents divFilAno As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtAno.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents txtAno As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle divFilCxaFat.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents divFilCxaFat As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle lblCaixa.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents lblCaixa As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Controle cboCaixa.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents cboCaixa As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle divFilPeriodo.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents divFilPeriodo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtDataDe.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents txtDataDe As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtDataAte.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents txtDataAte As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle divFilProfiss.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents divFilProfiss As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle Label2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Controle cboProfiss.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents cboProfiss As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle divFilFatura.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents divFilFatura As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle BtnRelatorio.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents BtnRelatorio As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle BtnExcel.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents BtnExcel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle CalendarExtender_DataFat.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents CalendarExtender_DataFat As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender_DataFat.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_DataFat As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle Val_DataFat.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_DataFat As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle Val_DataFatR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_DataFatR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle txtAnoMesIni_Cal.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents txtAnoMesIni_Cal As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender_MesAno.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_MesAno As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle Val_MesAno.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_MesAno As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle Val_MesAnoC.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_MesAnoC As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle txtAno_calendar.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents txtAno_calendar As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender_txtAno.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtAno As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle Val_txtAno.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtAno As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle Val_txtAnoR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtAnoR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle CalendarExtender_txtDataDe.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents CalendarExtender_txtDataDe As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender_txtDataDe.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDataDe As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle Val_txtDataDe.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtDataDe As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle Val_txtDataDeR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtDataDeR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle CalendarExtender_txtDataAte.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents CalendarExtender_txtDataAte As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender_txtDataAte.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDataAte As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle Val_txtDataAte.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtDataAte As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle Val_txtDataAteR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents Val_txtDataAteR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle gnParComVista.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents gnParComVista As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gnParRelComissao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents gnParRelComissao As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gnFlaZen.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents gnFlaZen As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gnFechaCaixa.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents gnFechaCaixa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gsCodUsuCxa.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents gsCodUsuCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle FraContent.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Para modificar, mova a declaração do campo do arquivo de designer a um arquivo code-behind.
    '''</remarks>
    Protected WithEvents FraContent As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
