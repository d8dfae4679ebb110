<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="welcome.aspx.vb" Inherits="garroTo.welcome" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body>
  <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
      <ContentTemplate>
        <asp:CheckBox ID="chkAgree" runat="server" />
        <asp:ImageButton ID="cmdIniciar" runat="server" />
      </ContentTemplate>
    </asp:UpdatePanel>
    <div id="PnlLicenca" runat="server">
      <asp:Label ID="lblLicenca" runat="server" />
    </div>
  </form>
</body>
</html>
