<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmMenu.aspx.vb" Inherits="garroTo.frmMenu" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body>
  <form id="frmMenu" runat="server">
    <img id="imgLogin" runat="server" />
    <span id="UserID" runat="server"></span>
    <div id="mnu_Comanda" runat="server"></div>
    <div id="mnu_Agenda" runat="server"></div>
    <div id="mnu_TerProf" runat="server"></div>
    <div id="mnu_Fecha" runat="server"></div>
    <div id="mnu_Lista" runat="server"></div>
    <div id="mnu_Estat" runat="server"></div>
    <div id="mnu_Config" runat="server"></div>
    <div id="PnlLicenca" runat="server">
      <asp:Label ID="lblLicenca" runat="server" />
    </div>
  </form>
</body>
</html>
