Option Strict On
Option Explicit On

Partial Public Class frmElradexCom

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
    '''MagCombo_panel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MagCombo_panel1 As Global.garroTo.MagCombo20_Panel.AspNet.VB.Controls.MagCombo_panel

    '''<summary>
    '''txtNomProf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNomProf As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtData As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboHora control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboHora As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboDuracao control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboDuracao As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtCodCliAge control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodCliAge As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNomCliAge control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNomCliAge As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtObsAgenda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtObsAgenda As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''vAgenda_SeqReg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vAgenda_SeqReg As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''vAgenda_Data control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vAgenda_Data As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''vAgenda_Hora control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vAgenda_Hora As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''vAgenda_CodProf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vAgenda_CodProf As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''vAgenda_CodCli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents vAgenda_CodCli As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''cbotipoAgenda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbotipoAgenda As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mDataSel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mDataSel As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''cboCtaDep0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboCtaDep0 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboParChq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboParChq As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtData0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtData0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CalendarExtender1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender1 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender1 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''ValtxtData0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData0 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''ValtxtData0R control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData0R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''GetBanco0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetBanco0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''GetNO_CHEQUE0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrParChq0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrParChq0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtData1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtData1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CalendarExtender2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender2 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender2 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''ValtxtData1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData1 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''ValtxtData1R control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData1R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''GetBanco1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetBanco1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''GetNO_CHEQUE1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrParChq1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrParChq1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtData2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtData2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CalendarExtender6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender6 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender3 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''ValtxtData2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData2 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''ValtxtData2R control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData2R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''GetBanco2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetBanco2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''GetNO_CHEQUE2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrParChq2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrParChq2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtData3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtData3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CalendarExtender4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender4 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender4 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''ValtxtData3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData3 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''ValtxtData3R control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData3R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''GetBanco3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetBanco3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''GetNO_CHEQUE3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrParChq3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrParChq3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtData4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtData4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CalendarExtender5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CalendarExtender5 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''MaskedEditExtender5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaskedEditExtender5 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''ValtxtData4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData4 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''ValtxtData4R control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtData4R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''GetBanco4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetBanco4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''GetNO_CHEQUE4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrParChq4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrParChq4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''GetCh_NOME control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetCh_NOME As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboOperVista0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOperVista0 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''VlrPagCartaoDeb0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VlrPagCartaoDeb0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboOperVista1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOperVista1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''VlrPagCartaoDeb1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VlrPagCartaoDeb1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboOperVista2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOperVista2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''VlrPagCartaoDeb2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VlrPagCartaoDeb2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboOperVista3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOperVista3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''VlrPagCartaoDeb3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VlrPagCartaoDeb3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboOperadora0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOperadora0 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboParcela0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboParcela0 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''VlrPagCartao0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VlrPagCartao0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboOperadora1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOperadora1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboParcela1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboParcela1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''VlrPagCartao1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VlrPagCartao1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboOperadora2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOperadora2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboParcela2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboParcela2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''VlrPagCartao2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VlrPagCartao2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboOperadora3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboOperadora3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboParcela3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboParcela3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''VlrPagCartao3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VlrPagCartao3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCotacao control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCotacao As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''mCodCli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mCodCli As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mFlaProv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mFlaProv As Global.System.Web.UI.WebControls.HiddenField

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
    '''txtCodCgcCpf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCodCgcCpf As Global.System.Web.UI.WebControls.TextBox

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
    '''txtPROFISSAO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPROFISSAO As Global.System.Web.UI.WebControls.TextBox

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
    Protected WithEvents cboTipo1 As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''cboTipo2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboTipo2 As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''imgFoto_cli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgFoto_cli As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''GetUsuario control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetUsuario As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''GetSenha control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetSenha As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''GetCh_Obs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GetCh_Obs As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnlCamera control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCamera As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlCapFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCapFile As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uploadimage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uploadimage As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''PnlMainComanda_Disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlMainComanda_Disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sayCodElradex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sayCodElradex As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''sayCodNF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sayCodNF As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SayDT_ADIC control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SayDT_ADIC As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''sayDT_CORTE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sayDT_CORTE As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''SayDT_EDIT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SayDT_EDIT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCod control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCod As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ValtxtCod control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtCod As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''ValtxtCodR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtCodR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''txtNome control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNome As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''BtnEdtCli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnEdtCli As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''cboTabPreco control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboTabPreco As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CodTabPreco control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CodTabPreco As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''cboProf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboProf As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtObs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtObs As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCod_cliPend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCod_cliPend As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ValtxtCod_cliPend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtCod_cliPend As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''ValtxtCod_cliPendR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValtxtCod_cliPendR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''txtNomePend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNomePend As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''TabContainer1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabContainer1 As Global.AjaxControlToolkit.TabContainer

    '''<summary>
    '''TabPanel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabPanel1 As Global.AjaxControlToolkit.TabPanel

    '''<summary>
    '''PnlServicoItem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlServicoItem As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlSelServico control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSelServico As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CBoxProf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBoxProf As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CBoxTipo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBoxTipo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CBoxAssi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBoxAssi As Global.System.Web.UI.WebControls.DropDownList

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
    '''gMaxDesCxa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gMaxDesCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gMaxDesProCxa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gMaxDesProCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gParArred control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gParArred As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gnParDescValor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gnParDescValor As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gStandAlone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gStandAlone As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gCodFunVal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gCodFunVal As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''TabPanel2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabPanel2 As Global.AjaxControlToolkit.TabPanel

    '''<summary>
    '''PnlProduto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlProduto As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlProdutos_container control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlProdutos_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlLinha control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlLinha As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtColCodigo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtColCodigo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtColDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtColDesc As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''txtColQtd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtColQtd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtColVlrUnitario control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtColVlrUnitario As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtColPerDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtColPerDesc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtColVlrTot control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtColVlrTot As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TabPanel3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabPanel3 As Global.AjaxControlToolkit.TabPanel

    '''<summary>
    '''PnlSumario control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlSumario As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlSumario_container control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlSumario_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlAgenda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlAgenda As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PnlAgenda_container control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlAgenda_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''imgFoto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgFoto As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cmdFoto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdFoto As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''cmdFotoArq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdFotoArq As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''cmdFotoDefault control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdFotoDefault As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''cmdFotoDelete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdFotoDelete As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''PnlDescTotal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlDescTotal As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TxtDescTotal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TxtDescTotal As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PnlEstac control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlEstac As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''cboESTAC control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboESTAC As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''PnlTotEstac control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlTotEstac As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtTotalEstac control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalEstac As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTotalServ control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalServ As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTotalProd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalProd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPrecoSubTotal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPrecoSubTotal As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTotalPend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalPend As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PopupControlExtender1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PopupControlExtender1 As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''txtTotalAdi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalAdi As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PopupControlExtender2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PopupControlExtender2 As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''txtPrecoTotal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPrecoTotal As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTotalPreVda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalPreVda As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtVlrPrePago control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrPrePago As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''pnlPagamento_disable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPagamento_disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblpagtoAdic control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblpagtoAdic As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtVlrDinCheque control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrDinCheque As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PnlPagDep control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlPagDep As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtVlrDeposito control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrDeposito As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrDeposito_pop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrDeposito_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''txtVlrCheque control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrCheque As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrCheque_pop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrCheque_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''PnlPagCCD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlPagCCD As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtVlrCartaoDeb control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrCartaoDeb As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrCartaoDeb_pop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrCartaoDeb_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''PnlPagCCR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlPagCCR As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtVlrCartao control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrCartao As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrCartao_pop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrCartao_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''txtVlrDolar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrDolar As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrDolar_pop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrDolar_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''txtVlrPendura control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrPendura As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''mFlaPagOutDem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mFlaPagOutDem As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtVlrPago control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrPago As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtVlrTroco control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVlrTroco As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCaixinha control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCaixinha As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCaixinha_pop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCaixinha_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''PnlCmdConfirma control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PnlCmdConfirma As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''mCodElradex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mCodElradex As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mDtaElradex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mDtaElradex As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mFlaFecha control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mFlaFecha As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''pnlPagto_enable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPagto_enable As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''COD_PAG control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents COD_PAG As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gImprCart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gImprCart As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gsCodUsuCxa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gsCodUsuCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''mnFlaComp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mnFlaComp As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''gsDtaAtu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gsDtaAtu As Global.System.Web.UI.WebControls.HiddenField
End Class
