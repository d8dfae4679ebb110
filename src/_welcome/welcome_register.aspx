<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="welcome_register.aspx.vb" Inherits="garroTo.welcome_register" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<!DOCTYPE html>
<html>
<head>
    <title>Cadastro</title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <p>E-mail: <asp:TextBox ID="txtEMail" runat="server" />
    <asp:CustomValidator ID="Val_txtEMail" runat="server" ControlToValidate="txtEMail" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtEMailR" runat="server" TargetControlID="Val_txtEMail" /></p>
    <p>Contato: <asp:TextBox ID="txtNomContato" runat="server" />
    <asp:CustomValidator ID="Val_txtNomContato" runat="server" ControlToValidate="txtNomContato" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtNomContatoR" runat="server" TargetControlID="Val_txtNomContato" /></p>
    <p>Empresa: <asp:TextBox ID="txtNomEmp" runat="server" />
    <asp:CustomValidator ID="Val_txtNomEmp" runat="server" ControlToValidate="txtNomEmp" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtNomEmpR" runat="server" TargetControlID="Val_txtNomEmp" /></p>
    <p>Telefone: <asp:TextBox ID="txtNumTel" runat="server" />
    <asp:CustomValidator ID="Val_txtNumTel" runat="server" ControlToValidate="txtNumTel" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtNumTelR" runat="server" TargetControlID="Val_txtNumTel" /></p>
    <asp:ImageButton ID="cmdIniciar" runat="server" AlternateText="Continuar" />
    <div id="PnlLicenca" runat="server">
      <asp:Label ID="lblLicenca" runat="server" />
    </div>
  </form>
</body>
</html>
