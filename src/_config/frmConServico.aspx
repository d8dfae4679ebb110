<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmConServico.aspx.vb" Inherits="garroTo.frmConServico" MasterPageFile="~/_config/frmConfig1.Master" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
  <div id="PnlMain_Disable" runat="server"></div>
  <asp:DropDownList ID="cboGrupo" runat="server" />
  <asp:TextBox ID="txtCodigo" runat="server" />
  <asp:TextBox ID="txtResumido" runat="server" />
  <asp:TextBox ID="txtEspecifica" runat="server" />
  <asp:TextBox ID="txtPreco" runat="server" />
  <asp:TextBox ID="txtVlrMax" runat="server" />
  <asp:TextBox ID="txtVlrMin" runat="server" />
  <asp:TextBox ID="txtVlrEstac" runat="server" />
  <asp:HiddenField ID="SeqRegServ" runat="server" />
  <div id="PnlServico" runat="server">
    <asp:DropDownList ID="cboView" runat="server" />
    <asp:TextBox ID="txtBusca" runat="server" />
    <asp:DropDownList ID="cboCodFam" runat="server" />
    <div id="PnlServico_content" runat="server"></div>
  </div>
</asp:Content>
