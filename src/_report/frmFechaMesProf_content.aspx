<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmFechaMesProf_content.aspx.vb" Inherits="garroTo.frmFechaMesProf_content" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body id="Body" runat="server">
  <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:UpdateProgress ID="UpdateProgress1" runat="server">
      <ProgressTemplate></ProgressTemplate>
    </asp:UpdateProgress>
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
      <ContentTemplate>
        <div id="header_print" runat="server"></div>
        <asp:Panel ID="PnlContent2" runat="server" Visible="false">
          <asp:Table ID="sprDetalhe" runat="server" />
        </asp:Panel>
        <asp:HiddenField ID="Condicao" runat="server" />
        <asp:Panel ID="pnlErro" runat="server" Visible="false">
          <asp:Label ID="lblErro" runat="server" />
        </asp:Panel>
        <asp:Timer ID="Timer1" runat="server" Interval="100" />
      </ContentTemplate>
    </asp:UpdatePanel>
  </form>
</body>
</html>
