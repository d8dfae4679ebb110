<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="welcome_register.aspx.vb" Inherits="garroTo.welcome_register" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body>
  <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:TextBox ID="txtEMail" runat="server" />
    <asp:CustomValidator ID="Val_txtEMail" runat="server" ControlToValidate="txtEMail" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtEMailR" runat="server" TargetControlID="Val_txtEMail" />
    <asp:TextBox ID="txtNomContato" runat="server" />
    <asp:CustomValidator ID="Val_txtNomContato" runat="server" ControlToValidate="txtNomContato" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtNomContatoR" runat="server" TargetControlID="Val_txtNomContato" />
    <asp:TextBox ID="txtNomEmp" runat="server" />
    <asp:CustomValidator ID="Val_txtNomEmp" runat="server" ControlToValidate="txtNomEmp" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtNomEmpR" runat="server" TargetControlID="Val_txtNomEmp" />
    <asp:TextBox ID="txtNumTel" runat="server" />
    <asp:CustomValidator ID="Val_txtNumTel" runat="server" ControlToValidate="txtNumTel" />
    <ajaxToolkit:ValidatorCalloutExtender ID="Val_txtNumTelR" runat="server" TargetControlID="Val_txtNumTel" />
    <asp:ImageButton ID="cmdIniciar" runat="server" />
    <div id="PnlLicenca" runat="server">
      <asp:Label ID="lblLicenca" runat="server" />
    </div>
  </form>
</body>
</html>
