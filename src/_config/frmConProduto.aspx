<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmConProduto.aspx.vb" Inherits="garroTo.frmConProduto" MasterPageFile="~/_config/frmConfig1.Master" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
  <div id="PnlMain_Disable" runat="server"></div>
  <asp:TextBox ID="txtCodPrd" runat="server" />
  <asp:TextBox ID="txtCodInterno" runat="server" />
  <asp:TextBox ID="getCod_Prd" runat="server" />
  <asp:DropDownList ID="txtCodFam" runat="server" />
  <asp:TextBox ID="getDescricao" runat="server" />
  <asp:TextBox ID="getDescr_Det" runat="server" />
  <asp:TextBox ID="GetUN" runat="server" />
  <asp:TextBox ID="getPreco_Vend" runat="server" />
  <asp:TextBox ID="getPreco_Func" runat="server" />
  <asp:TextBox ID="txtPerICMS" runat="server" />
  <asp:TextBox ID="getPreco_Comp" runat="server" />
  <asp:TextBox ID="txtPerIPI" runat="server" />
  <asp:TextBox ID="txtQtdIni" runat="server" />
  <asp:TextBox ID="txtQtdeMin" runat="server" />
  <asp:TextBox ID="txtQtdeMax" runat="server" />
  <asp:HiddenField ID="SeqRegServ" runat="server" />
  <div id="PnlProduto" runat="server">
    <asp:DropDownList ID="cboView" runat="server" />
    <asp:TextBox ID="txtBusca" runat="server" />
    <asp:DropDownList ID="cboCodFam" runat="server" />
    <div id="PnlProduto_content" runat="server"></div>
  </div>
</asp:Content>
