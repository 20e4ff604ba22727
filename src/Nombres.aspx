<%@ Page Language="C#" AutoEventWireup="false" Inherits="FondoAhorro.Nombres" %>
<html>
<head><title>Fondo de Ahorro - Administración</title></head>
<body>
<form id="Form1" method="post" runat="server">
    <asp:Label id="LblError" runat="server" ForeColor="Red" />
    <asp:Label id="LblNota" runat="server" ForeColor="Blue" />
    <asp:Label id="LblNota2" runat="server" ForeColor="Blue" />
    <p>
        <asp:TextBox id="TxtNombreBus" runat="server" />
        <asp:ImageButton id="ICmdBuscar" runat="server" AlternateText="Buscar" />
        <asp:ImageButton id="ICmdNuevo" runat="server" AlternateText="Nuevo" />
        <asp:ImageButton id="ICmdSalir" runat="server" AlternateText="Salir" />
    </p>
    <asp:DataGrid id="DG1" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10">
        <Columns>
            <asp:ButtonColumn CommandName="Select" Text="Seleccionar" />
            <asp:BoundColumn DataField="Nombre" HeaderText="NOMBRE" />
            <asp:BoundColumn DataField="Cuenta" HeaderText="CUENTA" />
        </Columns>
    </asp:DataGrid>
    <asp:Panel id="PnlNuevo" runat="server" Visible="False">
        <asp:Label id="LblAccion1" runat="server" Text="NUEVO AHORRADOR" /><br />
        <asp:Label id="LblOtroNombreTit" runat="server" Text="NOMBRE" /> <asp:TextBox id="TxtNombre" runat="server" /><br />
        <asp:Label id="LblOtraCuentaTit" runat="server" Text="CUENTA" /> <asp:TextBox id="TxtCuenta" runat="server" /><br />
        <asp:Label id="LblOtroNIPTit" runat="server" Text="NIP" /> <asp:TextBox id="TxtNIP" runat="server" /><br />
        <asp:ImageButton id="ICmdGNombres" runat="server" AlternateText="Guardar ahorrador" />
    </asp:Panel>
    <p>
        <asp:Label id="LblNombre" runat="server" Visible="False" />
        <asp:Button id="CmdCambiarNIP" runat="server" Text="Cambiar nombre y NIP" Visible="False" />
    </p>
    <asp:Panel id="PnlNewNIP" runat="server" Visible="False">
        <asp:Label id="LblAccion2" runat="server" Text="CAMBIO DE NOMBRE Y NIP" /><br />
        <asp:Label id="LblNombreNIPTit" runat="server" Text="NOMBRE" /> <asp:TextBox id="TxtNombreNIP" runat="server" /><br />
        <asp:Label id="LblNewNIPTit" runat="server" Text="NIP" /> <asp:TextBox id="TxtNewNIP" runat="server" /><br />
        <asp:ImageButton id="ICmdGNIP" runat="server" AlternateText="Guardar NIP" />
    </asp:Panel>
    <asp:DataGrid id="DGMovimientos" runat="server" Visible="False" AutoGenerateColumns="False"
        DataSource='<%# DsMovAdmin1 %>' DataMember="MOVIMIENTOS">
        <Columns>
            <asp:BoundColumn DataField="QUINCENA" HeaderText="QUINCENA" />
            <asp:BoundColumn DataField="PERIODO" HeaderText="PERIODO" />
            <asp:BoundColumn DataField="IMP_INI" HeaderText="SALDO INICIAL" DataFormatString="{0:C}" />
            <asp:BoundColumn DataField="RETIROS" HeaderText="RETIROS" DataFormatString="{0:C}" />
            <asp:BoundColumn DataField="DEPOSITOS" HeaderText="DEPÓSITOS" DataFormatString="{0:C}" />
            <asp:BoundColumn DataField="INTERES" HeaderText="INTERESES" DataFormatString="{0:C}" />
            <asp:BoundColumn DataField="IMP_FIN" HeaderText="SALDO FINAL" DataFormatString="{0:C}" />
            <asp:ButtonColumn CommandName="Delete" Text="Eliminar" />
        </Columns>
    </asp:DataGrid>
    <asp:DataGrid id="DGPeriodo" runat="server" Visible="False" AutoGenerateColumns="False"
        DataSource='<%# DsPeriodos1 %>' DataMember="PERIODOS">
        <Columns>
            <asp:ButtonColumn CommandName="Select" Text="Capturar" />
            <asp:BoundColumn DataField="PERIODO" HeaderText="PERIODO" />
            <asp:BoundColumn DataField="QUINCENA" HeaderText="QUINCENA" />
        </Columns>
    </asp:DataGrid>
    <asp:Panel id="PnlDatos" runat="server" Visible="False">
        <asp:Label id="LblFechaTit" runat="server" Text="PERIODO" /> <asp:Label id="LblPeriodoTit" runat="server" /><br />
        <asp:Label id="LblSalIniTit" runat="server" Text="SALDO INICIAL" /> <asp:TextBox id="TxtSalIni" runat="server" /><br />
        <asp:Label id="LblRetirosTit" runat="server" Text="RETIROS" /> <asp:TextBox id="TxtRetiros" runat="server" /><br />
        <asp:Label id="LblDepositosTit" runat="server" Text="DEPÓSITOS" /> <asp:TextBox id="TxtDepositos" runat="server" AutoPostBack="True" /><br />
        <asp:Label id="LblInteresTit" runat="server" Text="INTERESES" /> <asp:TextBox id="TxtInteres" runat="server" /><br />
        <asp:Label id="LblSalFinTit" runat="server" Text="SALDO FINAL" /> <asp:TextBox id="TxtSalFin" runat="server" /><br />
        <asp:ImageButton id="ICmdGuardar" runat="server" AlternateText="Guardar movimiento" />
    </asp:Panel>
    <div style="display:none">
        <asp:TextBox id="TxtNoCuenta" runat="server" />
        <asp:TextBox id="TxtQuincena" runat="server" />
        <asp:TextBox id="TxtPagina" runat="server" />
    </div>
</form>
</body>
</html>
