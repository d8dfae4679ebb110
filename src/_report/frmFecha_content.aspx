<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmFecha_content.aspx.vb" Inherits="garroTo.frmFecha_content" %>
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
          <asp:Label ID="SayTotalVenda" runat="server" />
          <asp:Label ID="SayTotalProduto" runat="server" />
          <asp:Label ID="SayTotalServico" runat="server" />
          <asp:Label ID="SayTotalEstac" runat="server" />
          <asp:Label ID="SayTotCheque" runat="server" />
          <asp:Label ID="SayTotChequePre" runat="server" />
          <asp:Label ID="SayTotChequeEle" runat="server" />
          <asp:Label ID="SayTotCartao" runat="server" />
          <asp:Label ID="SayTotDeposito" runat="server" />
          <asp:Label ID="SayTotalCR" runat="server" />
          <asp:Label ID="SayTotalDolar" runat="server" />
          <asp:Label ID="SayTotalRecebido" runat="server" />
          <asp:Label ID="SayTotCaixinha" runat="server" />
          <asp:Label ID="SayTotalCortesia" runat="server" />
          <asp:Label ID="SayTotalPreVenda" runat="server" />
          <asp:Label ID="SayTotalCaixaCR" runat="server" />
          <asp:Label ID="SayTotalCaixaDB" runat="server" />
          <asp:Label ID="SayTotalGeral" runat="server" />
          <asp:Label ID="lblDiferenca" runat="server" />
          <asp:Label ID="SayDiferenca" runat="server" />
          <asp:Label ID="lblDescSalao" runat="server" />
          <asp:Label ID="SayVlrSalao" runat="server" />
          <table id="sprEstat_head" runat="server"></table>
          <table id="sprEstat" runat="server"></table>
          <asp:Button ID="BotGraf1" runat="server" />
          <asp:Button ID="BotGraf2" runat="server" />
          <asp:Button ID="BotGraf3" runat="server" />
          <div id="sprCartao" runat="server"></div>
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
