<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="default.aspx.vb" Inherits="garroTo._default" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Login</title>
</head>
<body>
    <form id="frmLogin" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <div id="pnlLogin" runat="server">
            <h1>Login <asp:Label ID="lblVersao" runat="server" /></h1>
            <p>
                Usuário:
                <asp:TextBox ID="GetUsuario" runat="server" MaxLength="30" />
                <asp:CustomValidator ID="ValGetUsuario" runat="server" Display="Dynamic" />
                <ajaxToolkit:ValidatorCalloutExtender ID="ValGetUsuarioR" runat="server" TargetControlID="ValGetUsuario" />
            </p>
            <p>
                Senha:
                <asp:TextBox ID="GetSenha" runat="server" TextMode="Password" MaxLength="30" />
                <asp:CustomValidator ID="ValGetSenha" runat="server" Display="Dynamic" />
                <ajaxToolkit:ValidatorCalloutExtender ID="ValGetSenhaR" runat="server" TargetControlID="ValGetSenha" />
            </p>
            <p>
                <asp:ImageButton ID="cmdTool" runat="server" Visible="False" AlternateText="Configurar" />
                <asp:ImageButton ID="cmdOK" runat="server" AlternateText="Entrar" />
            </p>
        </div>
        <div id="PnlLicenca" runat="server">
            <asp:Label ID="lblLicenca" runat="server" />
        </div>
    </form>
</body>
</html>
