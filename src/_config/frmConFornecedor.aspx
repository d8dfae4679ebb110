<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmConFornecedor.aspx.vb" Inherits="garroTo.frmConFornecedor" MasterPageFile="~/_config/frmConfig1.Master" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <div id="PnlMain_Disable" runat="server"></div>
  <asp:TextBox ID="lblDtaAdt" runat="server" />
  <asp:TextBox ID="lblDtaEdt" runat="server" />
  <asp:TextBox ID="txtCodCgcCpf" runat="server" />
  <asp:CustomValidator ID="ValtxtCodCgcCpf" runat="server" ControlToValidate="txtCodCgcCpf" />
  <ajaxToolkit:ValidatorCalloutExtender ID="ValtxtCodCgcCpfR" runat="server" TargetControlID="ValtxtCodCgcCpf" />
  <asp:TextBox ID="txtNomFor" runat="server" />
  <asp:TextBox ID="txtRazSoc" runat="server" />
  <asp:TextBox ID="txtCodInscEst" runat="server" />
  <asp:TextBox ID="txtEndNom" runat="server" />
  <asp:TextBox ID="txtEndBai" runat="server" />
  <asp:TextBox ID="txtEndCid" runat="server" />
  <asp:TextBox ID="txtEndUF" runat="server" />
  <asp:TextBox ID="txtCEP" runat="server" />
  <asp:TextBox ID="txtContato" runat="server" />
  <asp:TextBox ID="txtNumTel" runat="server" />
  <asp:TextBox ID="txtEMAIL" runat="server" />
  <asp:HiddenField ID="SeqRegServ" runat="server" />
  <div id="PnlFornecedor" runat="server">
    <asp:DropDownList ID="cboView" runat="server" />
    <asp:TextBox ID="txtBusca" runat="server" />
    <div id="PnlFornec_content" runat="server"></div>
  </div>
</asp:Content>
