Partial Public Class frmConCliente

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''MagCombo_panel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MagCombo_panel1 As Global.garroTo.MagCombo20_Panel.AspNet.VB.Controls.MagCombo_panel

    '''<summary>
    '''PnlMain_Disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlMain_Disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtCodCli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodCli As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblDtaAdt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDtaAdt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblDtaEdt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDtaEdt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNomCli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNomCli As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDT_NASC control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDT_NASC As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCodCgcCpf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodCgcCpf As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTEL_RES control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTEL_RES As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTEL_COM control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTEL_COM As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTEL_CEL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTEL_CEL As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEmail As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''txtEMAIL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEMAIL As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboTipo1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboTipo1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboTipo2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboTipo2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboTabPreco control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboTabPreco As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtPROFISSAO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPROFISSAO As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgFoto_cli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgFoto_cli As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''txtESTADO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtESTADO As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''txtCIDADE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCIDADE As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''txtBAIRRO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBAIRRO As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''txtLOGRAD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLOGRAD As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtENDERECO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtENDERECO As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''txtNUMERO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNUMERO As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCEP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCEP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCEP_MaskedEditExtender control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCEP_MaskedEditExtender As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''txtObs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtObs As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDT_NASC_CalendarExtender control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDT_NASC_CalendarExtender As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''txtDT_NASC_MaskedEditExtender control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDT_NASC_MaskedEditExtender As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''txtDT_NASCVal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDT_NASCVal As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''txtDT_NASCValR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDT_NASCValR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''ValtxtCodCgcCpf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtCodCgcCpf As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''ValtxtCodCgcCpfR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtCodCgcCpfR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''SeqRegServ control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SeqRegServ As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtCod control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCod As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''PnlCliente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlCliente As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtBusca_codigo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBusca_codigo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtBusca_nome control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBusca_nome As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDtaIncIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaIncIni As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDtaIncFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaIncFim As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDtaAnivIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaAnivIni As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDtaAnivFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaAnivFim As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCEPIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCEPIni As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCEPFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCEPFim As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboProfiss control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboProfiss As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtServico control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtServico As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PnlSelServico_container control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlSelServico_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtDtaServIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaServIni As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDtaServFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDtaServFim As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtRegistro control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRegistro As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CalendarExtender_txtDtaIncIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender_txtDtaIncIni As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender_txtDtaIncIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDtaIncIni As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_txtDtaIncIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaIncIni As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_txtDtaIncIniR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaIncIniR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''CalendarExtender_txtDtaIncFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender_txtDtaIncFim As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender_txtDtaIncFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDtaIncFim As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_txtDtaIncFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaIncFim As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_txtDtaIncFimR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaIncFimR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''CalendarExtender_txtDtaServIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender_txtDtaServIni As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender_txtDtaServIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDtaServIni As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_txtDtaServIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaServIni As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_txtDtaServIniR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaServIniR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''CalendarExtender_txtDtaServFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender_txtDtaServFim As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender_txtDtaServFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDtaServFim As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_txtDtaServFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaServFim As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_txtDtaServFimR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaServFimR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''MaskedEditExtender_txtDtaAnivIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDtaAnivIni As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_txtDtaAnivIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaAnivIni As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_txtDtaAnivIniR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaAnivIniR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''MaskedEditExtender_txtDtaAnivFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtDtaAnivFim As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Val_txtDtaAnivFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaAnivFim As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Val_txtDtaAnivFimR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Val_txtDtaAnivFimR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''MaskedEditExtender_txtCEPIni control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtCEPIni As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''MaskedEditExtender_txtCEPFim control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender_txtCEPFim As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''PnlCliente_content control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlCliente_content As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Master property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Public Shadows ReadOnly Property Master() As garroTo.frmConfig1
        Get
            Return CType(MyBase.Master, garroTo.frmConfig1)
        End Get
    End Property
End Class
