<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmReport.aspx.vb" Inherits="garroTo.frmReport1" MasterPageFile="~/_report/frmReport.master" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
</asp:Content>
