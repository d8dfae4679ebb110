<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmFechamento.aspx.vb" Inherits="garroTo.frmFechamento" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<!DOCTYPE html>
<html>
<head>
  <script type="text/javascript" src="../js/frmFechamento.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <ajaxToolkit:ToolkitScriptManager ID="ToolkitScriptManager1" runat="server" />
    <asp:Image ID="imgLogo" runat="server" />
    <span id="UserID" runat="server"></span>
    <div id="DivTitulo" runat="server"></div>
    <div id="div1" runat="server">
      <asp:DropDownList ID="SelListagem" runat="server" />
    </div>
    <div id="divFilDtaFat" runat="server">
      <asp:TextBox ID="DataFat" runat="server" />
    </div>
    <div id="divFilMesAno" runat="server">
      <asp:TextBox ID="MesAno" runat="server" />
    </div>
    <div id="divFilCxaFat" runat="server">
      <asp:Label ID="lblCaixa" runat="server" />
      <asp:DropDownList ID="cboCaixa" runat="server" />
    </div>
    <div id="divFilPeriodo" runat="server">
      <asp:TextBox ID="txtDataDe" runat="server" />
      <asp:TextBox ID="txtDataAte" runat="server" />
    </div>
    <div id="divFilProfiss" runat="server">
      <asp:Label ID="Label2" runat="server" />
      <asp:DropDownList ID="cboProfiss" runat="server" />
    </div>
    <div id="divFilFatura" runat="server"></div>
    <div id="BtnRelatorio" runat="server">Relatório</div>
    <div id="BtnExcel" runat="server">Excel</div>
    <ajaxToolkit:CalendarExtender ID="CalendarExtender_DataFat" runat="server" TargetControlID="DataFat" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_DataFat" runat="server" TargetControlID="DataFat" />
    <asp:CustomValidator ID="Val_DataFat" runat="server" ControlToValidate="DataFat" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_DataFatR" runat="server" TargetControlID="Val_DataFat" />
    <ajaxToolkit:CalendarExtender ID="txtAnoMesIni_Cal" runat="server" TargetControlID="MesAno" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_MesAno" runat="server" TargetControlID="MesAno" />
    <asp:CustomValidator ID="Val_MesAno" runat="server" ControlToValidate="MesAno" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_MesAnoC" runat="server" TargetControlID="Val_MesAno" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender_txtDataDe" runat="server" TargetControlID="txtDataDe" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDataDe" runat="server" TargetControlID="txtDataDe" />
    <asp:CustomValidator ID="Val_txtDataDe" runat="server" ControlToValidate="txtDataDe" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDataDeR" runat="server" TargetControlID="Val_txtDataDe" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender_txtDataAte" runat="server" TargetControlID="txtDataAte" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender_txtDataAte" runat="server" TargetControlID="txtDataAte" />
    <asp:CustomValidator ID="Val_txtDataAte" runat="server" ControlToValidate="txtDataAte" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtDataAteR" runat="server" TargetControlID="Val_txtDataAte" />
    <asp:HiddenField ID="gnParComVista" runat="server" />
    <asp:HiddenField ID="gnParRelComissao" runat="server" />
    <asp:HiddenField ID="gnFlaZen" runat="server" />
    <asp:HiddenField ID="gnFechaCaixa" runat="server" />
    <asp:HiddenField ID="gsCodUsuCxa" runat="server" />
    <iframe id="FraContent" runat="server"></iframe>
  </form>
</body>
</html>
