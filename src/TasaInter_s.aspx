<%@ Page Language="C#" AutoEventWireup="false" Inherits="FondoAhorro.Menu" %>
<html>
<head><title>Fondo de Ahorro - Estado de cuenta</title></head>
<body>
<form id="Form1" method="post" runat="server">
    <asp:Image id="ImgLogoPJ" runat="server" AlternateText="Poder Judicial" />
    <asp:Image id="ImgLogoConsejo" runat="server" AlternateText="Consejo" />
    <h2><asp:Label id="LblEdoCuenta" runat="server" Text="ESTADO DE CUENTA" /></h2>
    <p>
        <asp:Label id="LblNomAhorradorTit" runat="server" Text="AHORRADOR:" />
        <asp:Label id="LblNombre" runat="server" />
        <asp:TextBox id="TxtCuenta" runat="server" ReadOnly="True" />
    </p>
    <asp:DataGrid id="DGMovimientos" runat="server" AutoGenerateColumns="False"
        DataSource='<%# DsMovimientos1 %>' DataMember="MOVIMIENTOS">
        <Columns>
            <asp:BoundColumn DataField="PERIODO" HeaderText="PERIODO" />
            <asp:BoundColumn DataField="IMP_INI" HeaderText="SALDO INICIAL" DataFormatString="{0:C}" />
            <asp:BoundColumn DataField="RETIROS" HeaderText="RETIROS" DataFormatString="{0:C}" />
            <asp:BoundColumn DataField="DEPOSITOS" HeaderText="DEPÓSITOS" DataFormatString="{0:C}" />
            <asp:BoundColumn DataField="INTERES" HeaderText="INTERESES" DataFormatString="{0:C}" />
            <asp:BoundColumn DataField="IMP_FIN" HeaderText="SALDO FINAL" DataFormatString="{0:C}" />
        </Columns>
    </asp:DataGrid>
    <asp:Label id="LblNota1" runat="server" />
    <asp:Label id="LblNota2" runat="server" />
    <asp:Label id="LblError" runat="server" ForeColor="Red" />
</form>
</body>
</html>
