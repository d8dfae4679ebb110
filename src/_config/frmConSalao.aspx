<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmConSalao.aspx.vb" Inherits="garroTo.frmConSalao" MasterPageFile="~/_config/frmConfig1.Master" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
  <asp:TextBox ID="txtDocCGC" runat="server" />
  <asp:TextBox ID="txtNomEmp" runat="server" />
  <asp:TextBox ID="txtRazSoc" runat="server" />
  <asp:TextBox ID="txtEndLog" runat="server" />
  <asp:TextBox ID="txtEndNom" runat="server" />
  <asp:TextBox ID="txtEndNum" runat="server" />
  <asp:TextBox ID="txtEndCpl" runat="server" />
  <asp:TextBox ID="txtEndBai" runat="server" />
  <asp:TextBox ID="txtEndCid" runat="server" />
  <asp:TextBox ID="txtEndUFE" runat="server" />
  <asp:TextBox ID="txtEndCEP" runat="server" />
  <asp:TextBox ID="txtInsMun" runat="server" />
  <asp:TextBox ID="txtSerRPS" runat="server" />
  <asp:TextBox ID="txtCodSerNFE" runat="server" />
  <asp:DropDownList ID="cboISSRetido" runat="server" />
  <asp:TextBox ID="txtEmail" runat="server" />
  <asp:TextBox ID="txtAliISS" runat="server" />
  <asp:DropDownList ID="cbogStandAlone" runat="server" />
  <asp:DropDownList ID="cbognFlaPendura" runat="server" />
  <asp:DropDownList ID="cbognParFechaPend" runat="server" />
  <asp:DropDownList ID="cbognParDescValor" runat="server" />
  <asp:TextBox ID="txtgMaxDesCxa" runat="server" />
  <asp:TextBox ID="txtgMaxDesAju" runat="server" />
  <asp:DropDownList ID="cbogParArred" runat="server" />
  <asp:DropDownList ID="cbogCxaAjud" runat="server" />
  <asp:DropDownList ID="cbogParShowValor" runat="server" />
  <asp:DropDownList ID="cbogImprCart" runat="server" />
  <asp:TextBox ID="txtHorIni1" runat="server" />
  <asp:TextBox ID="txtHorIni2" runat="server" />
  <asp:TextBox ID="txtHorIni3" runat="server" />
  <asp:TextBox ID="txtHorIni4" runat="server" />
  <asp:TextBox ID="txtHorIni5" runat="server" />
  <asp:TextBox ID="txtHorIni6" runat="server" />
  <asp:TextBox ID="txtHorIni7" runat="server" />
  <asp:TextBox ID="txtHorFim1" runat="server" />
  <asp:TextBox ID="txtHorFim2" runat="server" />
  <asp:TextBox ID="txtHorFim3" runat="server" />
  <asp:TextBox ID="txtHorFim4" runat="server" />
  <asp:TextBox ID="txtHorFim5" runat="server" />
  <asp:TextBox ID="txtHorFim6" runat="server" />
  <asp:TextBox ID="txtHorFim7" runat="server" />
  <asp:HiddenField ID="gsCodUsuCxa_tmp" runat="server" />
</asp:Content>
