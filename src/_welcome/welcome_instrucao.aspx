<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="welcome_instrucao.aspx.vb" Inherits="garroTo.welcome_instrucao" %>
<!DOCTYPE html>
<html>
<head>
    <title>Instruções</title>
</head>
<body>
  <form id="form1" runat="server">
    <p>Endereço deste servidor: <asp:Label ID="lblMyIP" runat="server" /></p>
    <asp:ImageButton ID="cmdIniciar" runat="server" AlternateText="Iniciar" />
    <div id="PnlLicenca" runat="server">
      <asp:Label ID="lblLicenca" runat="server" />
    </div>
  </form>
</body>
</html>
