<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmAgenda.aspx.vb" Inherits="garroTo.frmAgenda" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Assembly="garroTo" Namespace="garroTo.MagCombo20.AspNet.VB.Controls" TagPrefix="magcombo" %>
<%@ Register Assembly="garroTo" Namespace="garroTo.MagCombo20_Panel.AspNet.VB.Controls" TagPrefix="magcombopanel" %>
<!DOCTYPE html>
<html>
<head>
  <script type="text/javascript" src="../js/magcombo.js"></script>
  <script type="text/javascript">
    // named by the code-behind as the client combo's onChange: the chosen client's code goes to
    // txtCodCli, which AGE_GravaAgeCli reads (empty makes a provisional client of the typed name)
    function txtNomCli_onchange() {
      document.getElementById('txtCodCli').value = document.getElementById('txtNomCli_txtCodigo').value;
    }
  </script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <magcombopanel:MagCombo_panel ID="MagCombo_panel1" runat="server" />
    <asp:DropDownList ID="cbotipoHoraEsp" runat="server"><asp:ListItem Value="H">Horário especial</asp:ListItem><asp:ListItem Value="S">Folga</asp:ListItem></asp:DropDownList>
    <asp:TextBox ID="txtHoraIni1" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender1" runat="server" TargetControlID="txtHoraIni1" />
    <asp:TextBox ID="txtHoraFim1" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender2" runat="server" TargetControlID="txtHoraFim1" />
    <asp:TextBox ID="txtHoraIni2" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender3" runat="server" TargetControlID="txtHoraIni2" />
    <asp:TextBox ID="txtHoraFim2" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender4" runat="server" TargetControlID="txtHoraFim2" />
    <asp:TextBox ID="txtMotivoEsp" runat="server" />
    <asp:HiddenField ID="vHorEsp_CodProf" runat="server" />
    <asp:HiddenField ID="vHorEsp_Data" runat="server" />
    <asp:TextBox ID="txtNomProf" runat="server" />
    <asp:DropDownList ID="cbotipoAgenda" runat="server"><asp:ListItem Value="A">Agenda</asp:ListItem><asp:ListItem Value="S">Aviso</asp:ListItem><asp:ListItem Value="F">Folga</asp:ListItem></asp:DropDownList>
    <asp:TextBox ID="txtData" runat="server" />
    <asp:TextBox ID="txtHora" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="txtHora_MaskedEditExtender" runat="server" TargetControlID="txtHora" />
    <asp:TextBox ID="txtHoraFim" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="txtHoraFim_MaskedEditExtender1" runat="server" TargetControlID="txtHoraFim" />
    <asp:TextBox ID="txtMotivo" runat="server" />
    <asp:TextBox ID="txtDDD" runat="server" />
    <asp:TextBox ID="txtTel" runat="server" />
    <asp:DropDownList ID="cboDuracao" runat="server" />
    <asp:ListBox ID="lstCliente" runat="server" />
    <asp:TextBox ID="txtCodCli" runat="server" />
    <asp:CustomValidator ID="ValtxtCodCli" runat="server" ControlToValidate="txtCodCli" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtCodCliR" runat="server" TargetControlID="ValtxtCodCli" />
    <magcombo:MagCombo ID="txtNomCli" runat="server" SQL="SELECT CodCli, NomCli FROM StCliente" CampoTexto="NomCli" CampoCodigo="CodCli" QtdReg="20" />
    <asp:TextBox ID="txtObs" runat="server" />
    <asp:HiddenField ID="vAgenda_SeqReg" runat="server" />
    <asp:HiddenField ID="vAgenda_Data" runat="server" />
    <asp:HiddenField ID="vAgenda_Hora" runat="server" />
    <asp:HiddenField ID="vAgenda_CodProf" runat="server" />
    <asp:TextBox ID="txtDtaAlt" runat="server" />
    <ajaxToolkit:MaskedEditExtender ID="txtDtaAlt_MaskedEditExtender" runat="server" TargetControlID="txtDtaAlt" />
    <asp:CustomValidator ID="txtDtaAltVal" runat="server" ControlToValidate="txtDtaAlt" />
    <ajaxToolkit:ValidatorCalloutExtender ID="txtDtaAltValR" runat="server" TargetControlID="txtDtaAltVal" />
    <div id="PnlMain_Disable" runat="server"></div>
    <span id="UserID" runat="server"></span>
    <asp:HiddenField ID="mDataSel" runat="server" />
    <asp:HiddenField ID="gsCodUsuCxa" runat="server" />
  </form>
</body>
</html>
