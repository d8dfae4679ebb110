Option Strict On
Option Explicit On


Partial Public Class frmFechamento

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ToolkitScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ToolkitScriptManager1 As Global.AjaxControlToolkit.ToolkitScriptManager

    '''<summary>
    '''imgLogo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgLogo As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''UserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UserID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivTitulo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivTitulo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''div1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''SelListagem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SelListagem As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''divFilDtaFat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divFilDtaFat As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DataFat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DataFat As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divFilMesAno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divFilMesAno As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MesAno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MesAno As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divFilCxaFat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divFilCxaFat As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblCaixa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCaixa As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cboCaixa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboCaixa As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''divFilPeriodo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divFilPeriodo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtDataDe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDataDe As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDataAte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDataAte As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divFilProfiss control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divFilProfiss As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Label2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cboProfiss control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboProfiss As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''divFilFatura control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divFilFatura As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''BtnRelatorio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnRelatorio As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''BtnExcel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnExcel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CalendarExtender_DataFat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender_DataFat As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender_DataFat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_DataFat As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_DataFat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_DataFat As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_DataFatR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_DataFatR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''txtAnoMesIni_Cal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAnoMesIni_Cal As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender_MesAno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_MesAno As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_MesAno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_MesAno As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_MesAnoC control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_MesAnoC As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''CalendarExtender_txtDataDe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender_txtDataDe As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender_txtDataDe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDataDe As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_txtDataDe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDataDe As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_txtDataDeR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDataDeR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''CalendarExtender_txtDataAte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender_txtDataAte As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender_txtDataAte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDataAte As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_txtDataAte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDataAte As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_txtDataAteR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDataAteR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''gnParComVista control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gnParComVista As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gnParRelComissao control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gnParRelComissao As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gnFlaZen control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gnFlaZen As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gnFechaCaixa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gnFechaCaixa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gsCodUsuCxa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gsCodUsuCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''FraContent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FraContent As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
