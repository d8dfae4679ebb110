<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="welcome.aspx.vb" Inherits="garroTo.welcome" %>
<!DOCTYPE html>
<html>
<head>
    <title>Bem-vindo</title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
      <ContentTemplate>
        <asp:CheckBox ID="chkAgree" runat="server" Text="Li e aceito os termos e condições de uso" />
        <asp:ImageButton ID="cmdIniciar" runat="server" AlternateText="Continuar" />
      </ContentTemplate>
    </asp:UpdatePanel>
    <div id="PnlLicenca" runat="server">
      <asp:Label ID="lblLicenca" runat="server" />
    </div>
  </form>
</body>
</html>
