<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="welcome_instrucao.aspx.vb" Inherits="garroTo.welcome_instrucao" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Label ID="lblMyIP" runat="server" />
    <asp:ImageButton ID="cmdIniciar" runat="server" />
    <div id="PnlLicenca" runat="server">
      <asp:Label ID="lblLicenca" runat="server" />
    </div>
  </form>
</body>
</html>
