<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmConTabela.aspx.vb" Inherits="garroTo.frmConTabela" MasterPageFile="~/_config/frmConfig1.Master" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
  <div id="PnlMain_Disable" runat="server"></div>
  <asp:TextBox ID="txtDesCartao" runat="server" />
  <asp:TextBox ID="txtTxAdm" runat="server" />
  <asp:TextBox ID="txtTxAdmPre" runat="server" />
  <asp:DropDownList ID="cboQtdPar" runat="server" />
  <asp:DropDownList ID="cboCodCtaDep" runat="server" />
  <asp:HiddenField ID="SeqRegCCRE" runat="server" />
  <asp:HiddenField ID="NomTabCCRE" runat="server" />
  <asp:TextBox ID="txtCodGrupo" runat="server" />
  <asp:TextBox ID="txtDescGrupo" runat="server" />
  <asp:TextBox ID="txtOrdGrupo" runat="server" />
  <div id="PnlGrupoServ_Contabil" runat="server">
    <asp:DropDownList ID="CboColHisDesc" runat="server" />
    <asp:TextBox ID="txtCodSerNFE" runat="server" />
    <asp:TextBox ID="txtAliISS" runat="server" />
  </div>
  <asp:HiddenField ID="SeqRegGRUPO" runat="server" />
  <asp:HiddenField ID="NomTabGRUPO" runat="server" />
  <div id="PnlCargo" runat="server">
    <div id="PnlCargo_content" runat="server"></div>
  </div>
  <div id="PnlEstac" runat="server"></div>
  <div id="PnlTipoCli" runat="server"></div>
  <div id="PnlCtaBanco" runat="server"></div>
  <div id="PnlCarCredito" runat="server"></div>
  <div id="PnlCarDebito" runat="server"></div>
  <div id="PnlFamMaterial" runat="server"></div>
  <div id="PnlGrpElradex" runat="server">
    <div id="PnlGrpElradex_container" runat="server"></div>
  </div>
  <asp:HiddenField ID="gsCodUsuCxa_tmp" runat="server" />
</asp:Content>
