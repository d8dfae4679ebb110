<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmConCliente.aspx.vb" Inherits="garroTo.frmConCliente" MasterPageFile="~/_config/frmConfig1.Master" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Assembly="garroTo" Namespace="garroTo.MagCombo20.AspNet.VB.Controls" TagPrefix="magcombo" %>
<%@ Register Assembly="garroTo" Namespace="garroTo.MagCombo20_Panel.AspNet.VB.Controls" TagPrefix="magcombopanel" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
  <script type="text/javascript" src="../js/magcombo.js"></script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <magcombopanel:MagCombo_panel ID="MagCombo_panel1" runat="server" />
  <div id="PnlMain_Disable" runat="server"></div>
  <asp:TextBox ID="txtCodCli" runat="server" />
  <asp:TextBox ID="lblDtaAdt" runat="server" />
  <asp:TextBox ID="lblDtaEdt" runat="server" />
  <asp:TextBox ID="txtNomCli" runat="server" />
  <asp:TextBox ID="txtDT_NASC" runat="server" />
  <asp:TextBox ID="txtCodCgcCpf" runat="server" />
  <asp:TextBox ID="txtTEL_RES" runat="server" />
  <asp:TextBox ID="txtTEL_COM" runat="server" />
  <asp:TextBox ID="txtTEL_CEL" runat="server" />
  <input type="checkbox" id="chkEmail" runat="server" />
  <asp:TextBox ID="txtEMAIL" runat="server" />
  <asp:DropDownList ID="cboTipo1" runat="server" />
  <asp:DropDownList ID="cboTipo2" runat="server" />
  <asp:DropDownList ID="cboTabPreco" runat="server" />
  <asp:TextBox ID="txtPROFISSAO" runat="server" />
  <asp:Image ID="imgFoto_cli" runat="server" />
  <magcombo:MagCombo ID="txtESTADO" runat="server" SQL="SELECT * FROM CEP_UF" CampoTexto="UF_UF" CampoCodigo="UF_UF" CampoTexto1="NOME_UF" />
  <magcombo:MagCombo ID="txtCIDADE" runat="server" SQL="SELECT * FROM CEP_LOC" CampoTexto="NOME_LOC" CampoCodigo="CHAVE_LOC" QtdReg="20" />
  <magcombo:MagCombo ID="txtBAIRRO" runat="server" SQL="SELECT * FROM CEP_BAI" CampoTexto="EXTENSO_BAI" CampoCodigo="CHAVE_BAI" QtdReg="20" />
  <asp:TextBox ID="txtLOGRAD" runat="server" />
  <magcombo:MagCombo ID="txtENDERECO" runat="server" SQL="SELECT A.NOME_LOG, B.EXTENSO_BAI, A.CEP8_LOG FROM CEP_LOG A LEFT JOIN CEP_BAI B ON B.UF_BAI = A.UF_LOG AND B.CHVLOC_BAI = A.CHVLOCAL_LOG AND B.CHAVE_BAI = A.CHVBAI1_LOG" CampoTexto="NOME_LOG" CampoCodigo="CEP8_LOG" CampoTexto1="EXTENSO_BAI" CampoTexto2="CEP8_LOG" QtdReg="20" />
  <asp:TextBox ID="txtNUMERO" runat="server" />
  <asp:TextBox ID="txtCEP" runat="server" />
  <ajaxToolkit:MaskedEditExtender ID="txtCEP_MaskedEditExtender" runat="server" TargetControlID="txtCEP" />
  <asp:TextBox ID="txtObs" runat="server" />
  <ajaxToolkit:CalendarExtender ID="txtDT_NASC_CalendarExtender" runat="server" TargetControlID="txtDT_NASC" />
  <ajaxToolkit:MaskedEditExtender ID="txtDT_NASC_MaskedEditExtender" runat="server" TargetControlID="txtDT_NASC" />
  <asp:CustomValidator ID="txtDT_NASCVal" runat="server" ControlToValidate="txtDT_NASC" />
  <ajaxToolkit:ValidatorCalloutExtender ID="txtDT_NASCValR" runat="server" TargetControlID="txtDT_NASCVal" />
  <asp:CustomValidator ID="ValtxtCodCgcCpf" runat="server" ControlToValidate="txtCodCgcCpf" />
  <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtCodCgcCpfR" runat="server" TargetControlID="ValtxtCodCgcCpf" />
  <asp:HiddenField ID="SeqRegServ" runat="server" />
  <asp:HiddenField ID="txtCod" runat="server" />
  <div id="PnlCliente" runat="server">
    <asp:TextBox ID="txtBusca_codigo" runat="server" />
    <asp:TextBox ID="txtBusca_nome" runat="server" />
    <asp:TextBox ID="txtDtaIncIni" runat="server" />
    <asp:TextBox ID="txtDtaIncFim" runat="server" />
    <asp:TextBox ID="txtDtaAnivIni" runat="server" />
    <asp:TextBox ID="txtDtaAnivFim" runat="server" />
    <asp:TextBox ID="txtCEPIni" runat="server" />
    <asp:TextBox ID="txtCEPFim" runat="server" />
    <asp:DropDownList ID="cboProfiss" runat="server" />
    <asp:TextBox ID="txtServico" runat="server" />
    <div id="PnlSelServico_container" runat="server"></div>
    <asp:TextBox ID="txtDtaServIni" runat="server" />
    <asp:TextBox ID="txtDtaServFim" runat="server" />
    <asp:TextBox ID="txtRegistro" runat="server" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender_txtDtaIncIni" runat="server" TargetControlID="txtDtaIncIni" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDtaIncIni" runat="server" TargetControlID="txtDtaIncIni" />
    <asp:CustomValidator ID="Val_txtDtaIncIni" runat="server" ControlToValidate="txtDtaIncIni" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDtaIncIniR" runat="server" TargetControlID="Val_txtDtaIncIni" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender_txtDtaIncFim" runat="server" TargetControlID="txtDtaIncFim" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDtaIncFim" runat="server" TargetControlID="txtDtaIncFim" />
    <asp:CustomValidator ID="Val_txtDtaIncFim" runat="server" ControlToValidate="txtDtaIncFim" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDtaIncFimR" runat="server" TargetControlID="Val_txtDtaIncFim" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender_txtDtaServIni" runat="server" TargetControlID="txtDtaServIni" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDtaServIni" runat="server" TargetControlID="txtDtaServIni" />
    <asp:CustomValidator ID="Val_txtDtaServIni" runat="server" ControlToValidate="txtDtaServIni" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDtaServIniR" runat="server" TargetControlID="Val_txtDtaServIni" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender_txtDtaServFim" runat="server" TargetControlID="txtDtaServFim" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDtaServFim" runat="server" TargetControlID="txtDtaServFim" />
    <asp:CustomValidator ID="Val_txtDtaServFim" runat="server" ControlToValidate="txtDtaServFim" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDtaServFimR" runat="server" TargetControlID="Val_txtDtaServFim" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDtaAnivIni" runat="server" TargetControlID="txtDtaAnivIni" />
    <asp:CustomValidator ID="Val_txtDtaAnivIni" runat="server" ControlToValidate="txtDtaAnivIni" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDtaAnivIniR" runat="server" TargetControlID="Val_txtDtaAnivIni" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDtaAnivFim" runat="server" TargetControlID="txtDtaAnivFim" />
    <asp:CustomValidator ID="Val_txtDtaAnivFim" runat="server" ControlToValidate="txtDtaAnivFim" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDtaAnivFimR" runat="server" TargetControlID="Val_txtDtaAnivFim" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtCEPIni" runat="server" TargetControlID="txtCEPIni" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtCEPFim" runat="server" TargetControlID="txtCEPFim" />
    <div id="PnlCliente_content" runat="server"></div>
  </div>
</asp:Content>
