<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmConUsers.aspx.vb" Inherits="garroTo.frmConUsers" MasterPageFile="~/_config/frmConfig1.Master" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
  <div id="PnlUser_disable" runat="server"></div>
  <asp:TextBox ID="txtAbrev" runat="server" />
  <asp:TextBox ID="txtCodigo" runat="server" />
  <asp:DropDownList ID="cboCargo" runat="server" />
  <asp:TextBox ID="txtNome" runat="server" />
  <div id="PnlSenha" runat="server">
    <asp:TextBox ID="txtSenha" runat="server" />
    <asp:TextBox ID="txtConfSenha" runat="server" />
  </div>
  <asp:CheckBox ID="chkHabWeb" runat="server" />
  <asp:DropDownList ID="cboTipoProf" runat="server" />
  <asp:DropDownList ID="cboQtdAte" runat="server" />
  <asp:TextBox ID="txtComiss" runat="server" />
  <asp:TextBox ID="txtComissAssi" runat="server" />
  <asp:DropDownList ID="cboEquipe" runat="server" />
  <asp:TextBox ID="txtHorIni1_1" runat="server" />
  <asp:HiddenField ID="txtHorIni1" runat="server" />
  <asp:TextBox ID="txtHorIni1_2" runat="server" />
  <asp:HiddenField ID="txtHorIni2" runat="server" />
  <asp:TextBox ID="txtHorIni1_3" runat="server" />
  <asp:HiddenField ID="txtHorIni3" runat="server" />
  <asp:TextBox ID="txtHorIni1_4" runat="server" />
  <asp:HiddenField ID="txtHorIni4" runat="server" />
  <asp:TextBox ID="txtHorIni1_5" runat="server" />
  <asp:HiddenField ID="txtHorIni5" runat="server" />
  <asp:TextBox ID="txtHorIni1_6" runat="server" />
  <asp:HiddenField ID="txtHorIni6" runat="server" />
  <asp:TextBox ID="txtHorIni1_7" runat="server" />
  <asp:HiddenField ID="txtHorIni7" runat="server" />
  <asp:TextBox ID="txtHorFim1_1" runat="server" />
  <asp:HiddenField ID="txtHorFim1" runat="server" />
  <asp:TextBox ID="txtHorFim1_2" runat="server" />
  <asp:HiddenField ID="txtHorFim2" runat="server" />
  <asp:TextBox ID="txtHorFim1_3" runat="server" />
  <asp:HiddenField ID="txtHorFim3" runat="server" />
  <asp:TextBox ID="txtHorFim1_4" runat="server" />
  <asp:HiddenField ID="txtHorFim4" runat="server" />
  <asp:TextBox ID="txtHorFim1_5" runat="server" />
  <asp:HiddenField ID="txtHorFim5" runat="server" />
  <asp:TextBox ID="txtHorFim1_6" runat="server" />
  <asp:HiddenField ID="txtHorFim6" runat="server" />
  <asp:TextBox ID="txtHorFim1_7" runat="server" />
  <asp:HiddenField ID="txtHorFim7" runat="server" />
  <asp:TextBox ID="txtHorIni2_1" runat="server" />
  <asp:TextBox ID="txtHorIni2_2" runat="server" />
  <asp:TextBox ID="txtHorIni2_3" runat="server" />
  <asp:TextBox ID="txtHorIni2_4" runat="server" />
  <asp:TextBox ID="txtHorIni2_5" runat="server" />
  <asp:TextBox ID="txtHorIni2_6" runat="server" />
  <asp:TextBox ID="txtHorIni2_7" runat="server" />
  <asp:TextBox ID="txtHorFim2_1" runat="server" />
  <asp:TextBox ID="txtHorFim2_2" runat="server" />
  <asp:TextBox ID="txtHorFim2_3" runat="server" />
  <asp:TextBox ID="txtHorFim2_4" runat="server" />
  <asp:TextBox ID="txtHorFim2_5" runat="server" />
  <asp:TextBox ID="txtHorFim2_6" runat="server" />
  <asp:TextBox ID="txtHorFim2_7" runat="server" />
  <div id="PnlDescFunc" runat="server">
    <asp:TextBox ID="txtPerDesSer" runat="server" />
    <asp:TextBox ID="txtPerDesPro" runat="server" />
  </div>
  <div id="PnlHabilitacao_Container" runat="server"></div>
  <asp:HiddenField ID="TABFUNHAB" runat="server" />
</asp:Content>
