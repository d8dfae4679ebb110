Partial Public Class frmTermProf

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''PnlMain_Disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlMain_Disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PopUp_Agenda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PopUp_Agenda As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Agenda_HeadProf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Agenda_HeadProf As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Agenda_HeadHora control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Agenda_HeadHora As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlAgenda_content control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAgenda_content As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlAgenda_horas control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAgenda_horas As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PopUp_Relatorio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PopUp_Relatorio As Global.System.Web.UI.HtmlControls.HtmlGenericControl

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
    '''BtnRelatorio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnRelatorio As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FraContent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FraContent As Global.System.Web.UI.HtmlControls.HtmlGenericControl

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
    '''pnlObs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlObs As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtObs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtObs As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnlSelServico control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSelServico As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CBoxTipo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBoxTipo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblPrecoItemSemDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPrecoItemSemDesc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LblDesconto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LblDesconto As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDesc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblPrecoItem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPrecoItem As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''mnCodSer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnCodSer As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mnVlrMax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnVlrMax As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mnVlrMin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnVlrMin As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mnFator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnFator As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mnDescMax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnDescMax As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''UserID_AutDes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UserID_AutDes As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CBoxProf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBoxProf As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CBoxAssi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBoxAssi As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtDtaAlt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaAlt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDtaAlt_MaskedEditExtender control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaAlt_MaskedEditExtender As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''txtDtaAltVal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaAltVal As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''txtDtaAltValR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaAltValR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''UserID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UserID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivSair control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivSair As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlMainListaDisable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlMainListaDisable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlDetItens control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlDetItens As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''imgFoto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgFoto As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cmdFotoArq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdFotoArq As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uploadimage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uploadimage As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''PnlServicoItem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlServicoItem As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlServicoItem_container control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlServicoItem_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEquipe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEquipe As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlDetFolder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlDetFolder As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''gsCodUsuCxa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gsCodUsuCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gsCodEquipe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gsCodEquipe As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gsDataDif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gsDataDif As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''vSeqPre control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vSeqPre As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''vFlaAberto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vFlaAberto As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CodCli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CodCli As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gnParDescValor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gnParDescValor As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gParArred control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gParArred As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mCodElradex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mCodElradex As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtCod control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCod As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gMaxDesCxa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gMaxDesCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''vStandAlone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vStandAlone As Global.System.Web.UI.WebControls.HiddenField
End Class
