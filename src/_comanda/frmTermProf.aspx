<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmTermProf.aspx.vb" Inherits="garroTo.frmTermProf" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body>
  <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <div id="PnlMain_Disable" runat="server"></div>
    <div id="PopUp_Agenda" runat="server">
      <div id="Agenda_HeadProf" runat="server"></div>
      <div id="Agenda_HeadHora" runat="server"></div>
      <div id="pnlAgenda_content" runat="server"></div>
      <div id="pnlAgenda_horas" runat="server"></div>
    </div>
    <div id="PopUp_Relatorio" runat="server">
      <asp:DropDownList ID="SelListagem" runat="server" />
      <div id="divFilDtaFat" runat="server">
        <asp:TextBox ID="DataFat" runat="server" />
      </div>
      <div id="divFilPeriodo" runat="server">
        <asp:TextBox ID="txtDataDe" runat="server" />
        <asp:TextBox ID="txtDataAte" runat="server" />
      </div>
      <div id="BtnRelatorio" runat="server"></div>
      <iframe id="FraContent" runat="server"></iframe>
      <ajaxToolkit:CalendarExtender ID="CalendarExtender_DataFat" runat="server" TargetControlID="DataFat" />
      <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_DataFat" runat="server" TargetControlID="DataFat" />
      <asp:CustomValidator ID="Val_DataFat" runat="server" ControlToValidate="DataFat" />
      <ajaxToolkit:ValidatorCalloutExtender ID="Val_DataFatR" runat="server" TargetControlID="Val_DataFat" />
      <ajaxToolkit:CalendarExtender ID="CalendarExtender_txtDataDe" runat="server" TargetControlID="txtDataDe" />
      <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDataDe" runat="server" TargetControlID="txtDataDe" />
      <asp:CustomValidator ID="Val_txtDataDe" runat="server" ControlToValidate="txtDataDe" />
      <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDataDeR" runat="server" TargetControlID="Val_txtDataDe" />
      <ajaxToolkit:CalendarExtender ID="CalendarExtender_txtDataAte" runat="server" TargetControlID="txtDataAte" />
      <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDataAte" runat="server" TargetControlID="txtDataAte" />
      <asp:CustomValidator ID="Val_txtDataAte" runat="server" ControlToValidate="txtDataAte" />
      <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDataAteR" runat="server" TargetControlID="Val_txtDataAte" />
    </div>
    <div id="pnlObs" runat="server">
      <asp:TextBox ID="txtObs" runat="server" />
    </div>
    <div id="pnlSelServico" runat="server">
      <asp:DropDownList ID="CBoxTipo" runat="server" />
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
      <asp:HiddenField ID="CBoxProf" runat="server" />
      <asp:HiddenField ID="CBoxAssi" runat="server" />
    </div>
    <asp:TextBox ID="txtDtaAlt" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="txtDtaAlt_MaskedEditExtender" runat="server" TargetControlID="txtDtaAlt" />
    <asp:CustomValidator ID="txtDtaAltVal" runat="server" ControlToValidate="txtDtaAlt" />
    <ajaxToolkit:ValidatorCalloutExtender ID="txtDtaAltValR" runat="server" TargetControlID="txtDtaAltVal" />
    <span id="UserID" runat="server"></span>
    <div id="DivSair" runat="server"></div>
    <div id="PnlMainListaDisable" runat="server"></div>
    <div id="pnlDetItens" runat="server"></div>
    <asp:Image ID="imgFoto" runat="server" />
    <div id="cmdFotoArq" runat="server"></div>
    <input type="file" id="uploadimage" runat="server" />
    <div id="PnlServicoItem" runat="server">
      <div id="PnlServicoItem_container" runat="server"></div>
    </div>
    <span id="lblEquipe" runat="server"></span>
    <div id="PnlDetFolder" runat="server"></div>
    <asp:HiddenField ID="gsCodUsuCxa" runat="server" />
    <asp:HiddenField ID="gsCodEquipe" runat="server" />
    <asp:HiddenField ID="gsDataDif" runat="server" />
    <asp:HiddenField ID="vSeqPre" runat="server" />
    <asp:HiddenField ID="vFlaAberto" runat="server" />
    <asp:HiddenField ID="CodCli" runat="server" />
    <asp:HiddenField ID="gnParDescValor" runat="server" />
    <asp:HiddenField ID="gParArred" runat="server" />
    <asp:HiddenField ID="mCodElradex" runat="server" />
    <asp:HiddenField ID="txtCod" runat="server" />
    <asp:HiddenField ID="gMaxDesCxa" runat="server" />
    <asp:HiddenField ID="vStandAlone" runat="server" />
  </form>
</body>
</html>
