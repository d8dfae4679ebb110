<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmMenu.aspx.vb" Inherits="garroTo.frmMenu" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body>
  <form id="frmMenu" runat="server">
    <img id="imgLogin" runat="server" />
    <span id="UserID" runat="server"></span>
    <div id="mnu_Comanda" runat="server"><a href="_comanda/frmAbreElradex.aspx">Comanda</a></div>
    <div id="mnu_Agenda" runat="server"><a href="_comanda/frmAgenda.aspx">Agenda</a></div>
    <div id="mnu_TerProf" runat="server"><a href="_comanda/frmTermProf.aspx">Terminal do Profissional</a></div>
    <div id="mnu_Fecha" runat="server"><a href="_report/frmFechamento.aspx">Fechamento</a></div>
    <div id="mnu_Lista" runat="server"><a href="_report/frmReport.aspx">Listagens</a></div>
    <div id="mnu_Estat" runat="server"><a href="_report/frmEstatistica.aspx">Estatísticas</a></div>
    <div id="mnu_Config" runat="server"><a href="_config/frmConSalao.aspx">Configuração</a></div>
    <div id="PnlLicenca" runat="server">
      <asp:Label ID="lblLicenca" runat="server" />
    </div>
  </form>
</body>
</html>
