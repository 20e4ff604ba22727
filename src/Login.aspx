<%@ Page Language="C#" AutoEventWireup="false" Inherits="FondoAhorro.Login" %>
<html>
<head><title>Fondo de Ahorro - Acceso</title></head>
<body>
<form id="Form1" method="post" runat="server">
    <p>CUENTA <asp:TextBox id="TxtCuenta" runat="server" /></p>
    <p>NIP <asp:TextBox id="TxtNIP" runat="server" TextMode="Password" /></p>
    <asp:Button id="CmdEntrar" runat="server" Text="Entrar" />
    <asp:Label id="LblNota" runat="server" ForeColor="Blue" />
    <asp:Label id="LblError" runat="server" ForeColor="Red" />
</form>
</body>
</html>
