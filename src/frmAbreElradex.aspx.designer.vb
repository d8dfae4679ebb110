Partial Public Class frmAbreElradex

    '''<summary>
    '''Controle form2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents form2 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Controle ScriptManager1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''Controle MagCombo_panel1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents MagCombo_panel1 As Global.garroTo.MagCombo20_Panel.AspNet.VB.Controls.MagCombo_panel

    '''<summary>
    '''Controle PnlMain_Disable.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlMain_Disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtNomProf.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtNomProf As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtData.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtData As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboHora.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboHora As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle cboDuracao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboDuracao As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle txtCodCliAge.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCodCliAge As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtNomCliAge.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtNomCliAge As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtObsAgenda.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtObsAgenda As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle vAgenda_SeqReg.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents vAgenda_SeqReg As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle vAgenda_Data.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents vAgenda_Data As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle vAgenda_Hora.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents vAgenda_Hora As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle vAgenda_CodProf.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents vAgenda_CodProf As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle vAgenda_CodCli.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents vAgenda_CodCli As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle cbotipoAgenda.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cbotipoAgenda As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle mDataSel.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mDataSel As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle cboCtaDep0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboCtaDep0 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle cboParChq.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboParChq As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle txtData0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtData0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle CalendarExtender1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents CalendarExtender1 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents MaskedEditExtender1 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle ValtxtData0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData0 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle ValtxtData0R.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData0R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle GetBanco0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetBanco0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle GetNO_CHEQUE0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrParChq0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrParChq0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtData1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtData1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle CalendarExtender2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents CalendarExtender2 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents MaskedEditExtender2 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle ValtxtData1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData1 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle ValtxtData1R.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData1R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle GetBanco1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetBanco1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle GetNO_CHEQUE1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrParChq1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrParChq1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtData2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtData2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle CalendarExtender6.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents CalendarExtender6 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents MaskedEditExtender3 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle ValtxtData2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData2 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle ValtxtData2R.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData2R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle GetBanco2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetBanco2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle GetNO_CHEQUE2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrParChq2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrParChq2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtData3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtData3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle CalendarExtender4.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents CalendarExtender4 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender4.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents MaskedEditExtender4 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle ValtxtData3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData3 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle ValtxtData3R.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData3R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle GetBanco3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetBanco3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle GetNO_CHEQUE3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrParChq3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrParChq3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtData4.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtData4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle CalendarExtender5.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents CalendarExtender5 As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle MaskedEditExtender5.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents MaskedEditExtender5 As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle ValtxtData4.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData4 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle ValtxtData4R.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtData4R As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle GetBanco4.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetBanco4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle GetNO_CHEQUE4.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetNO_CHEQUE4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrParChq4.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrParChq4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle GetCh_NOME.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetCh_NOME As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboOperVista0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboOperVista0 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle VlrPagCartaoDeb0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents VlrPagCartaoDeb0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboOperVista1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboOperVista1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle VlrPagCartaoDeb1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents VlrPagCartaoDeb1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboOperVista2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboOperVista2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle VlrPagCartaoDeb2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents VlrPagCartaoDeb2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboOperVista3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboOperVista3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle VlrPagCartaoDeb3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents VlrPagCartaoDeb3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboOperadora0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboOperadora0 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle cboParcela0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboParcela0 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle VlrPagCartao0.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents VlrPagCartao0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboOperadora1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboOperadora1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle cboParcela1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboParcela1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle VlrPagCartao1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents VlrPagCartao1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboOperadora2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboOperadora2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle cboParcela2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboParcela2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle VlrPagCartao2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents VlrPagCartao2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboOperadora3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboOperadora3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle cboParcela3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboParcela3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle VlrPagCartao3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents VlrPagCartao3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtCotacao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCotacao As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle mCodCli.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mCodCli As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle mFlaProv.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mFlaProv As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle txtNomCli.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtNomCli As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtDT_NASC.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDT_NASC As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtDT_NASC_CalendarExtender.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDT_NASC_CalendarExtender As Global.AjaxControlToolkit.CalendarExtender

    '''<summary>
    '''Controle txtDT_NASC_MaskedEditExtender.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDT_NASC_MaskedEditExtender As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle txtDT_NASCVal.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDT_NASCVal As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle txtDT_NASCValR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDT_NASCValR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle txtCodCgcCpf.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCodCgcCpf As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle ValtxtCodCgcCpf.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtCodCgcCpf As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle ValtxtCodCgcCpfR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtCodCgcCpfR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle txtESTADO.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtESTADO As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle txtCIDADE.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCIDADE As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle txtBAIRRO.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtBAIRRO As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle txtLOGRAD.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtLOGRAD As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtENDERECO.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtENDERECO As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle txtNUMERO.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtNUMERO As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtCEP.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCEP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtCEP_MaskedEditExtender.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCEP_MaskedEditExtender As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle txtTEL_RES.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtTEL_RES As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtTEL_COM.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtTEL_COM As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtTEL_CEL.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtTEL_CEL As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtPROFISSAO.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtPROFISSAO As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle chkEmail.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents chkEmail As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''Controle txtEMAIL.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtEMAIL As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle cboTipo1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboTipo1 As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle cboTipo2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboTipo2 As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle imgFoto_cli.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents imgFoto_cli As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Controle GetUsuario.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetUsuario As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle GetSenha.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetSenha As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle GetCh_Obs.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents GetCh_Obs As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle pnlCamera.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents pnlCamera As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle pnlCapFile.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents pnlCapFile As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle uploadimage.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents uploadimage As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Controle txtDtaAlt.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDtaAlt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtDtaAlt_MaskedEditExtender.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDtaAlt_MaskedEditExtender As Global.AjaxControlToolkit.MaskedEditExtender

    '''<summary>
    '''Controle txtDtaAltVal.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDtaAltVal As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle txtDtaAltValR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDtaAltValR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle pnlLinhaSaiProd.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents pnlLinhaSaiProd As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtColSol_saiPro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColSol_saiPro As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle txtColTip_saiPro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColTip_saiPro As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle txtColCodigo_saiPro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColCodigo_saiPro As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtColDesc_saiPro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColDesc_saiPro As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle txtColUND_saiPro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColUND_saiPro As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtColQtd_saiPro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColQtd_saiPro As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtColVlrUnitario_saiPro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColVlrUnitario_saiPro As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtColVlrTot_saiPro.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColVlrTot_saiPro As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle getCodCli.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents getCodCli As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle sayCodElradex.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents sayCodElradex As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Controle sayCodNF.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents sayCodNF As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle UserID.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents UserID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle PnlMainListaDisable.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlMainListaDisable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle pnlDetItens.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents pnlDetItens As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle PnlMainComanda_Disable.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlMainComanda_Disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle SayDT_ADIC.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents SayDT_ADIC As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Controle sayDT_CORTE.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents sayDT_CORTE As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Controle SayDT_EDIT.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents SayDT_EDIT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Controle txtCod.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCod As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle ValtxtCod.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtCod As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle ValtxtCodR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtCodR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle txtNome.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtNome As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle BtnEdtCli.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents BtnEdtCli As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Controle cboTabPreco.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboTabPreco As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle CodTabPreco.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents CodTabPreco As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle cboProf.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboProf As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle txtObs.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtObs As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtCod_cliPend.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCod_cliPend As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle ValtxtCod_cliPend.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtCod_cliPend As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''Controle ValtxtCod_cliPendR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents ValtxtCod_cliPendR As Global.AjaxControlToolkit.ValidatorCalloutExtender

    '''<summary>
    '''Controle txtNomePend.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtNomePend As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle TabContainer1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents TabContainer1 As Global.AjaxControlToolkit.TabContainer

    '''<summary>
    '''Controle TabPanel1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents TabPanel1 As Global.AjaxControlToolkit.TabPanel

    '''<summary>
    '''Controle PnlServicoItem.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlServicoItem As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle pnlSelServico.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents pnlSelServico As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle CBoxProf.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents CBoxProf As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle CBoxTipo.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents CBoxTipo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle CBoxAssi.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents CBoxAssi As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle lblPrecoItemSemDesc.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents lblPrecoItemSemDesc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle LblDesconto.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents LblDesconto As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtDesc.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtDesc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle lblPrecoItem.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents lblPrecoItem As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle mnCodSer.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mnCodSer As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle mnVlrMax.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mnVlrMax As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle mnVlrMin.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mnVlrMin As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle mnFator.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mnFator As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle mnDescMax.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mnDescMax As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle UserID_AutDes.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents UserID_AutDes As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle TabPanel2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents TabPanel2 As Global.AjaxControlToolkit.TabPanel

    '''<summary>
    '''Controle PnlProduto.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlProduto As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle PnlProdutos_container.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlProdutos_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle pnlLinha.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents pnlLinha As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtColLabel.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColLabel As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtColCodigo.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColCodigo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtColDesc.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColDesc As Global.garroTo.MagCombo20.AspNet.VB.Controls.MagCombo

    '''<summary>
    '''Controle txtColQtd.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColQtd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtColVlrUnitario.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColVlrUnitario As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtColPerDesc.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColPerDesc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtColVlrTot.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtColVlrTot As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle TabPanel3.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents TabPanel3 As Global.AjaxControlToolkit.TabPanel

    '''<summary>
    '''Controle PnlSumario.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlSumario As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle PnlSumario_container.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlSumario_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle PnlAgenda.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlAgenda As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle PnlAgenda_container.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlAgenda_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle imgFoto.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents imgFoto As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Controle cmdFoto.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cmdFoto As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Controle cmdFotoArq.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cmdFotoArq As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Controle cmdFotoDefault.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cmdFotoDefault As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Controle cmdFotoDelete.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cmdFotoDelete As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Controle PnlDescTotal.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlDescTotal As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle TxtDescTotal.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents TxtDescTotal As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle PnlEstac.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlEstac As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle cboESTAC.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents cboESTAC As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Controle PnlTotEstac.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlTotEstac As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtTotalEstac.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtTotalEstac As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtTotalServ.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtTotalServ As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtTotalProd.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtTotalProd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtPrecoSubTotal.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtPrecoSubTotal As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtTotalPend.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtTotalPend As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle PopupControlExtender1.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PopupControlExtender1 As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''Controle txtTotalAdi.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtTotalAdi As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle PopupControlExtender2.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PopupControlExtender2 As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''Controle txtPrecoTotal.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtPrecoTotal As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtTotalPreVda.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtTotalPreVda As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle txtVlrPrePago.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrPrePago As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle pnlPagamento_disable.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents pnlPagamento_disable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle lblpagtoAdic.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents lblpagtoAdic As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Controle txtVlrDinCheque.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrDinCheque As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle PnlPagDep.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlPagDep As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtVlrDeposito.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrDeposito As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrDeposito_pop.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrDeposito_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''Controle txtVlrCheque.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrCheque As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrCheque_pop.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrCheque_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''Controle PnlPagCCD.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlPagCCD As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtVlrCartaoDeb.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrCartaoDeb As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrCartaoDeb_pop.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrCartaoDeb_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''Controle PnlPagCCR.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlPagCCR As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle txtVlrCartao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrCartao As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrCartao_pop.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrCartao_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''Controle txtVlrDolar.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrDolar As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrDolar_pop.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrDolar_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''Controle txtVlrPendura.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrPendura As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle mFlaPagOutDem.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mFlaPagOutDem As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle txtVlrPago.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrPago As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtVlrTroco.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtVlrTroco As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtCaixinha.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCaixinha As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Controle txtCaixinha_pop.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents txtCaixinha_pop As Global.AjaxControlToolkit.PopupControlExtender

    '''<summary>
    '''Controle PnlCmdAcao.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlCmdAcao As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle PnlCmdConfirma.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents PnlCmdConfirma As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Controle mCodElradex.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mCodElradex As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle mDtaElradex.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mDtaElradex As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle mFlaFecha.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents mFlaFecha As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle pnlPagto_enable.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents pnlPagto_enable As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle COD_PAG.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents COD_PAG As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gImprCart.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents gImprCart As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gsCodUsuCxa.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents gsCodUsuCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gMaxDesCxa.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents gMaxDesCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gMaxDesProCxa.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents gMaxDesProCxa As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gParArred.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents gParArred As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gnParDescValor.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents gnParDescValor As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gStandAlone.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents gStandAlone As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gCodFunVal.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents gCodFunVal As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Controle gsDataDif.
    '''</summary>
    '''<remarks>
    '''Campo gerado automaticamente.
    '''Modificar a declaração de campo para mover, do arquivo de designer para o arquivo code-behind, apenas se necessário.
    '''</remarks>
    Protected WithEvents gsDataDif As Global.System.Web.UI.WebControls.HiddenField
End Class
