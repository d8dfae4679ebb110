<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frm_setup.aspx.vb" Inherits="garroTo.frm_setup" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<!DOCTYPE html>
<html>
<head>
    <title>Configuração</title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <div id="pnlLogin" runat="server">
      <p>Usuário: <asp:TextBox ID="GetUsuario" runat="server" />
      <asp:CustomValidator ID="ValGetUsuario" runat="server" ControlToValidate="GetUsuario" />
      <ajaxToolkit:ValidatorCalloutExtender ID="ValGetUsuarioR" runat="server" TargetControlID="ValGetUsuario" /></p>
      <p>Senha: <asp:TextBox ID="txtSenha" runat="server" TextMode="Password" /></p>
      <p>Banco de dados: <asp:TextBox ID="txtDataBaseName" runat="server" /></p>
      <p>Servidor: <asp:TextBox ID="txtServerName" runat="server" /></p>
      <p>Pasta das fotos: <asp:TextBox ID="txtPathFoto" runat="server" />
      <asp:CustomValidator ID="Val_txtPathFoto" runat="server" ControlToValidate="txtPathFoto" />
      <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtPathFotoR" runat="server" TargetControlID="Val_txtPathFoto" /></p>
      <asp:ImageButton ID="cmdSair" runat="server" AlternateText="Sair" />
      <asp:ImageButton ID="cmdOK" runat="server" AlternateText="Gravar" />
      <asp:ImageButton ID="cmdSair0" runat="server" AlternateText="Compactar fotos" />
    </div>
    <div id="PnlLicenca" runat="server">
      <asp:Label ID="lblLicenca" runat="server" />
    </div>
  </form>
</body>
</html>
