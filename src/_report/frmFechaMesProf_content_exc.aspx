<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmFechaMesProf_content_exc.aspx.vb" Inherits="garroTo.frmFechaMesProf_content_exc" %>
<!DOCTYPE html>
<html>
<head>
</head>
<body id="Body" runat="server">
  <form id="form1" runat="server">
    <asp:Table ID="sprDetalhe" runat="server" />
  </form>
</body>
</html>
