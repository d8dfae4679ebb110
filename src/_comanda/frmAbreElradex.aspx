<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmAbreElradex.aspx.vb" Inherits="garroTo.frmAbreElradex" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Assembly="garroTo" Namespace="garroTo.MagCombo20.AspNet.VB.Controls" TagPrefix="magcombo" %>
<%@ Register Assembly="garroTo" Namespace="garroTo.MagCombo20_Panel.AspNet.VB.Controls" TagPrefix="magcombopanel" %>
<!DOCTYPE html>
<html>
<head>
  <script type="text/javascript" src="../js/magcombo.js"></script>
</head>
<body>
  <form id="form2" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <magcombopanel:MagCombo_panel ID="MagCombo_panel1" runat="server" />
    <div id="PnlMain_Disable" runat="server"></div>
    <asp:TextBox ID="txtNomProf" runat="server" />
    <asp:TextBox ID="txtData" runat="server" />
    <asp:DropDownList ID="cboHora" runat="server" />
    <asp:DropDownList ID="cboDuracao" runat="server" />
    <asp:TextBox ID="txtCodCliAge" runat="server" />
    <asp:TextBox ID="txtNomCliAge" runat="server" />
    <asp:TextBox ID="txtObsAgenda" runat="server" />
    <asp:HiddenField ID="vAgenda_SeqReg" runat="server" />
    <asp:HiddenField ID="vAgenda_Data" runat="server" />
    <asp:HiddenField ID="vAgenda_Hora" runat="server" />
    <asp:HiddenField ID="vAgenda_CodProf" runat="server" />
    <asp:HiddenField ID="vAgenda_CodCli" runat="server" />
    <asp:HiddenField ID="cbotipoAgenda" runat="server" />
    <asp:HiddenField ID="mDataSel" runat="server" />
    <asp:DropDownList ID="cboCtaDep0" runat="server" />
    <asp:DropDownList ID="cboParChq" runat="server" />
    <asp:TextBox ID="txtData0" runat="server" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender1" runat="server" TargetControlID="txtData0" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender1" runat="server" TargetControlID="txtData0" />
    <asp:CustomValidator ID="ValtxtData0" runat="server" ControlToValidate="txtData0" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtData0R" runat="server" TargetControlID="ValtxtData0" />
    <asp:TextBox ID="GetBanco0" runat="server" />
    <asp:TextBox ID="GetNO_CHEQUE0" runat="server" />
    <asp:TextBox ID="txtVlrParChq0" runat="server" />
    <asp:TextBox ID="txtData1" runat="server" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender2" runat="server" TargetControlID="txtData1" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender2" runat="server" TargetControlID="txtData1" />
    <asp:CustomValidator ID="ValtxtData1" runat="server" ControlToValidate="txtData1" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtData1R" runat="server" TargetControlID="ValtxtData1" />
    <asp:TextBox ID="GetBanco1" runat="server" />
    <asp:TextBox ID="GetNO_CHEQUE1" runat="server" />
    <asp:TextBox ID="txtVlrParChq1" runat="server" />
    <asp:TextBox ID="txtData2" runat="server" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender6" runat="server" TargetControlID="txtData2" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender3" runat="server" TargetControlID="txtData2" />
    <asp:CustomValidator ID="ValtxtData2" runat="server" ControlToValidate="txtData2" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtData2R" runat="server" TargetControlID="ValtxtData2" />
    <asp:TextBox ID="GetBanco2" runat="server" />
    <asp:TextBox ID="GetNO_CHEQUE2" runat="server" />
    <asp:TextBox ID="txtVlrParChq2" runat="server" />
    <asp:TextBox ID="txtData3" runat="server" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender4" runat="server" TargetControlID="txtData3" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender4" runat="server" TargetControlID="txtData3" />
    <asp:CustomValidator ID="ValtxtData3" runat="server" ControlToValidate="txtData3" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtData3R" runat="server" TargetControlID="ValtxtData3" />
    <asp:TextBox ID="GetBanco3" runat="server" />
    <asp:TextBox ID="GetNO_CHEQUE3" runat="server" />
    <asp:TextBox ID="txtVlrParChq3" runat="server" />
    <asp:TextBox ID="txtData4" runat="server" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender5" runat="server" TargetControlID="txtData4" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender5" runat="server" TargetControlID="txtData4" />
    <asp:CustomValidator ID="ValtxtData4" runat="server" ControlToValidate="txtData4" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtData4R" runat="server" TargetControlID="ValtxtData4" />
    <asp:TextBox ID="GetBanco4" runat="server" />
    <asp:TextBox ID="GetNO_CHEQUE4" runat="server" />
    <asp:TextBox ID="txtVlrParChq4" runat="server" />
    <asp:TextBox ID="GetCh_NOME" runat="server" />
    <asp:DropDownList ID="cboOperVista0" runat="server" />
    <asp:TextBox ID="VlrPagCartaoDeb0" runat="server" />
    <asp:DropDownList ID="cboOperVista1" runat="server" />
    <asp:TextBox ID="VlrPagCartaoDeb1" runat="server" />
    <asp:DropDownList ID="cboOperVista2" runat="server" />
    <asp:TextBox ID="VlrPagCartaoDeb2" runat="server" />
    <asp:DropDownList ID="cboOperVista3" runat="server" />
    <asp:TextBox ID="VlrPagCartaoDeb3" runat="server" />
    <asp:DropDownList ID="cboOperadora0" runat="server" />
    <asp:DropDownList ID="cboParcela0" runat="server" />
    <asp:TextBox ID="VlrPagCartao0" runat="server" />
    <asp:DropDownList ID="cboOperadora1" runat="server" />
    <asp:DropDownList ID="cboParcela1" runat="server" />
    <asp:TextBox ID="VlrPagCartao1" runat="server" />
    <asp:DropDownList ID="cboOperadora2" runat="server" />
    <asp:DropDownList ID="cboParcela2" runat="server" />
    <asp:TextBox ID="VlrPagCartao2" runat="server" />
    <asp:DropDownList ID="cboOperadora3" runat="server" />
    <asp:DropDownList ID="cboParcela3" runat="server" />
    <asp:TextBox ID="VlrPagCartao3" runat="server" />
    <asp:TextBox ID="txtCotacao" runat="server" />
    <asp:HiddenField ID="mCodCli" runat="server" />
    <asp:HiddenField ID="mFlaProv" runat="server" />
    <asp:TextBox ID="txtNomCli" runat="server" />
    <asp:TextBox ID="txtDT_NASC" runat="server" />
    <ajaxToolkit:CalendarExtender ID="txtDT_NASC_CalendarExtender" runat="server" TargetControlID="txtDT_NASC" />
    <ajaxToolkit:MaskedEditExtender ID="txtDT_NASC_MaskedEditExtender" runat="server" TargetControlID="txtDT_NASC" />
    <asp:CustomValidator ID="txtDT_NASCVal" runat="server" ControlToValidate="txtDT_NASC" />
    <ajaxToolkit:ValidatorCalloutExtender ID="txtDT_NASCValR" runat="server" TargetControlID="txtDT_NASCVal" />
    <asp:TextBox ID="txtCodCgcCpf" runat="server" />
    <asp:CustomValidator ID="ValtxtCodCgcCpf" runat="server" ControlToValidate="txtCodCgcCpf" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtCodCgcCpfR" runat="server" TargetControlID="ValtxtCodCgcCpf" />
    <magcombo:MagCombo ID="txtESTADO" runat="server" CampoTexto="UF_UF" CampoCodigo="UF_UF" CampoTexto1="NOME_UF" />
    <magcombo:MagCombo ID="txtCIDADE" runat="server" CampoTexto="NOME_LOC" CampoCodigo="CHAVE_LOC" QtdReg="20" />
    <magcombo:MagCombo ID="txtBAIRRO" runat="server" CampoTexto="EXTENSO_BAI" CampoCodigo="CHAVE_BAI" QtdReg="20" />
    <asp:TextBox ID="txtLOGRAD" runat="server" />
    <magcombo:MagCombo ID="txtENDERECO" runat="server" CampoTexto="NOME_LOG" CampoCodigo="CEP8_LOG" CampoTexto1="EXTENSO_BAI" CampoTexto2="CEP8_LOG" QtdReg="20" />
    <asp:TextBox ID="txtNUMERO" runat="server" />
    <asp:TextBox ID="txtCEP" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="txtCEP_MaskedEditExtender" runat="server" TargetControlID="txtCEP" />
    <asp:TextBox ID="txtTEL_RES" runat="server" />
    <asp:TextBox ID="txtTEL_COM" runat="server" />
    <asp:TextBox ID="txtTEL_CEL" runat="server" />
    <asp:TextBox ID="txtPROFISSAO" runat="server" />
    <input type="checkbox" id="chkEmail" runat="server" />
    <asp:TextBox ID="txtEMAIL" runat="server" />
    <magcombo:MagCombo ID="cboTipo1" runat="server" SQL="SELECT SeqReg, Descricao FROM TabExtend" Condicao="NomCampo = 'FlaTipo1'" CampoTexto="Descricao" CampoCodigo="SeqReg" NoMatch="false" />
    <magcombo:MagCombo ID="cboTipo2" runat="server" SQL="SELECT SeqReg, Descricao FROM TabExtend" Condicao="NomCampo = 'FlaTipo2'" CampoTexto="Descricao" CampoCodigo="SeqReg" NoMatch="false" />
    <asp:Image ID="imgFoto_cli" runat="server" />
    <asp:TextBox ID="GetUsuario" runat="server" />
    <asp:TextBox ID="GetSenha" runat="server" />
    <asp:TextBox ID="GetCh_Obs" runat="server" />
    <div id="pnlCamera" runat="server"></div>
    <div id="pnlCapFile" runat="server">
      <input type="file" id="uploadimage" runat="server" />
    </div>
    <asp:TextBox ID="txtDtaAlt" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="txtDtaAlt_MaskedEditExtender" runat="server" TargetControlID="txtDtaAlt" />
    <asp:CustomValidator ID="txtDtaAltVal" runat="server" ControlToValidate="txtDtaAlt" />
    <ajaxToolkit:ValidatorCalloutExtender ID="txtDtaAltValR" runat="server" TargetControlID="txtDtaAltVal" />
    <div id="pnlLinhaSaiProd" runat="server">
      <asp:DropDownList ID="txtColSol_saiPro" runat="server" />
      <asp:DropDownList ID="txtColTip_saiPro" runat="server"><asp:ListItem Value="S">Saída</asp:ListItem></asp:DropDownList>
      <asp:TextBox ID="txtColCodigo_saiPro" runat="server" />
      <magcombo:MagCombo ID="txtColDesc_saiPro" runat="server" SQL="SELECT CodPrd, Descricao, UN FROM StCadPro" CampoTexto="Descricao" CampoCodigo="CodPrd" CampoTexto1="UN" QtdReg="20" />
      <asp:TextBox ID="txtColUND_saiPro" runat="server" />
      <asp:TextBox ID="txtColQtd_saiPro" runat="server" />
      <asp:TextBox ID="txtColVlrUnitario_saiPro" runat="server" />
      <asp:TextBox ID="txtColVlrTot_saiPro" runat="server" />
    </div>
    <asp:TextBox ID="getCodCli" runat="server" />
    <asp:Label ID="sayCodElradex" runat="server" />
    <asp:TextBox ID="sayCodNF" runat="server" />
    <span id="UserID" runat="server"></span>
    <div id="PnlMainListaDisable" runat="server"></div>
    <div id="pnlDetItens" runat="server"></div>
    <div id="PnlMainComanda_Disable" runat="server"></div>
    <asp:Label ID="SayDT_ADIC" runat="server" />
    <asp:Label ID="sayDT_CORTE" runat="server" />
    <asp:Label ID="SayDT_EDIT" runat="server" />
    <asp:TextBox ID="txtCod" runat="server" />
    <asp:CustomValidator ID="ValtxtCod" runat="server" ControlToValidate="txtCod" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtCodR" runat="server" TargetControlID="ValtxtCod" />
    <magcombo:MagCombo ID="txtNome" runat="server" SQL="SELECT CodCli, NomCli FROM StCliente" CampoTexto="NomCli" CampoCodigo="CodCli" QtdReg="20" />
    <img id="BtnEdtCli" runat="server" />
    <asp:DropDownList ID="cboTabPreco" runat="server" />
    <asp:HiddenField ID="CodTabPreco" runat="server" />
    <asp:DropDownList ID="cboProf" runat="server" />
    <asp:TextBox ID="txtObs" runat="server" />
    <asp:TextBox ID="txtCod_cliPend" runat="server" />
    <asp:CustomValidator ID="ValtxtCod_cliPend" runat="server" ControlToValidate="txtCod_cliPend" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtCod_cliPendR" runat="server" TargetControlID="ValtxtCod_cliPend" />
    <magcombo:MagCombo ID="txtNomePend" runat="server" SQL="SELECT CodCli, NomCli FROM StCliente" CampoTexto="NomCli" CampoCodigo="CodCli" QtdReg="20" />
    <ajaxToolkit:TabContainer ID="TabContainer1" runat="server">
      <ajaxToolkit:TabPanel ID="TabPanel1" runat="server">
        <ContentTemplate>
          <div id="PnlServicoItem" runat="server"></div>
          <div id="pnlSelServico" runat="server">
            <asp:DropDownList ID="CBoxProf" runat="server" />
            <asp:DropDownList ID="CBoxTipo" runat="server" />
            <asp:DropDownList ID="CBoxAssi" runat="server" />
            <asp:TextBox ID="lblPrecoItemSemDesc" runat="server" />
            <span id="LblDesconto" runat="server"></span>
            <asp:TextBox ID="txtDesc" runat="server" />
            <asp:TextBox ID="lblPrecoItem" runat="server" />
            <asp:HiddenField ID="mnCodSer" runat="server" />
            <asp:HiddenField ID="mnVlrMax" runat="server" />
            <asp:HiddenField ID="mnVlrMin" runat="server" />
            <asp:HiddenField ID="mnFator" runat="server" />
            <asp:HiddenField ID="mnDescMax" runat="server" />
            <asp:HiddenField ID="UserID_AutDes" runat="server" />
          </div>
        </ContentTemplate>
      </ajaxToolkit:TabPanel>
      <ajaxToolkit:TabPanel ID="TabPanel2" runat="server">
        <ContentTemplate>
          <div id="PnlProduto" runat="server">
            <div id="PnlProdutos_container" runat="server"></div>
            <div id="pnlLinha" runat="server">
              <asp:TextBox ID="txtColLabel" runat="server" />
              <asp:TextBox ID="txtColCodigo" runat="server" />
              <magcombo:MagCombo ID="txtColDesc" runat="server" SQL="SELECT CodPrd, Descricao, UN FROM StCadPro" CampoTexto="Descricao" CampoCodigo="CodPrd" CampoTexto1="UN" QtdReg="20" />
              <asp:TextBox ID="txtColQtd" runat="server" />
              <asp:TextBox ID="txtColVlrUnitario" runat="server" />
              <asp:TextBox ID="txtColPerDesc" runat="server" />
              <asp:TextBox ID="txtColVlrTot" runat="server" />
            </div>
          </div>
        </ContentTemplate>
      </ajaxToolkit:TabPanel>
      <ajaxToolkit:TabPanel ID="TabPanel3" runat="server">
        <ContentTemplate>
          <div id="PnlSumario" runat="server">
            <div id="PnlSumario_container" runat="server"></div>
          </div>
          <div id="PnlAgenda" runat="server">
            <div id="PnlAgenda_container" runat="server"></div>
          </div>
        </ContentTemplate>
      </ajaxToolkit:TabPanel>
    </ajaxToolkit:TabContainer>
    <asp:Image ID="imgFoto" runat="server" />
    <img id="cmdFoto" runat="server" />
    <img id="cmdFotoArq" runat="server" />
    <img id="cmdFotoDefault" runat="server" />
    <img id="cmdFotoDelete" runat="server" />
    <div id="PnlDescTotal" runat="server">
      <asp:TextBox ID="TxtDescTotal" runat="server" />
    </div>
    <div id="PnlEstac" runat="server">
      <asp:DropDownList ID="cboESTAC" runat="server" />
    </div>
    <div id="PnlTotEstac" runat="server">
      <asp:TextBox ID="txtTotalEstac" runat="server" />
    </div>
    <asp:TextBox ID="txtTotalServ" runat="server" />
    <asp:TextBox ID="txtTotalProd" runat="server" />
    <asp:TextBox ID="txtPrecoSubTotal" runat="server" />
    <asp:TextBox ID="txtTotalPend" runat="server" />
    <ajaxToolkit:PopupControlExtender ID="PopupControlExtender1" runat="server" TargetControlID="txtTotalPend" />
    <asp:TextBox ID="txtTotalAdi" runat="server" />
    <ajaxToolkit:PopupControlExtender ID="PopupControlExtender2" runat="server" TargetControlID="txtTotalAdi" />
    <asp:TextBox ID="txtPrecoTotal" runat="server" />
    <asp:HiddenField ID="txtTotalPreVda" runat="server" />
    <asp:HiddenField ID="txtVlrPrePago" runat="server" />
    <div id="pnlPagamento_disable" runat="server"></div>
    <asp:Label ID="lblpagtoAdic" runat="server" />
    <asp:TextBox ID="txtVlrDinCheque" runat="server" />
    <div id="PnlPagDep" runat="server">
      <asp:TextBox ID="txtVlrDeposito" runat="server" />
      <ajaxToolkit:PopupControlExtender ID="txtVlrDeposito_pop" runat="server" TargetControlID="txtVlrDeposito" />
    </div>
    <asp:TextBox ID="txtVlrCheque" runat="server" />
    <ajaxToolkit:PopupControlExtender ID="txtVlrCheque_pop" runat="server" TargetControlID="txtVlrCheque" />
    <div id="PnlPagCCD" runat="server">
      <asp:TextBox ID="txtVlrCartaoDeb" runat="server" />
      <ajaxToolkit:PopupControlExtender ID="txtVlrCartaoDeb_pop" runat="server" TargetControlID="txtVlrCartaoDeb" />
    </div>
    <div id="PnlPagCCR" runat="server">
      <asp:TextBox ID="txtVlrCartao" runat="server" />
      <ajaxToolkit:PopupControlExtender ID="txtVlrCartao_pop" runat="server" TargetControlID="txtVlrCartao" />
    </div>
    <asp:TextBox ID="txtVlrDolar" runat="server" />
    <ajaxToolkit:PopupControlExtender ID="txtVlrDolar_pop" runat="server" TargetControlID="txtVlrDolar" />
    <asp:TextBox ID="txtVlrPendura" runat="server" />
    <asp:HiddenField ID="mFlaPagOutDem" runat="server" />
    <asp:TextBox ID="txtVlrPago" runat="server" />
    <asp:TextBox ID="txtVlrTroco" runat="server" />
    <asp:TextBox ID="txtCaixinha" runat="server" />
    <ajaxToolkit:PopupControlExtender ID="txtCaixinha_pop" runat="server" TargetControlID="txtCaixinha" />
    <div id="PnlCmdAcao" runat="server"></div>
    <div id="PnlCmdConfirma" runat="server"></div>
    <asp:HiddenField ID="mCodElradex" runat="server" />
    <asp:HiddenField ID="mDtaElradex" runat="server" />
    <asp:HiddenField ID="mFlaFecha" runat="server" />
    <asp:HiddenField ID="pnlPagto_enable" runat="server" />
    <asp:HiddenField ID="COD_PAG" runat="server" />
    <asp:HiddenField ID="gImprCart" runat="server" />
    <asp:HiddenField ID="gsCodUsuCxa" runat="server" />
    <asp:HiddenField ID="gMaxDesCxa" runat="server" />
    <asp:HiddenField ID="gMaxDesProCxa" runat="server" />
    <asp:HiddenField ID="gParArred" runat="server" />
    <asp:HiddenField ID="gnParDescValor" runat="server" />
    <asp:HiddenField ID="gStandAlone" runat="server" />
    <asp:HiddenField ID="gCodFunVal" runat="server" />
    <asp:HiddenField ID="gsDataDif" runat="server" />
  </form>
</body>
</html>
