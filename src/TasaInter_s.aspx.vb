' Shows a savings account statement on first load of the page. InitializeComponent, run from
' Page_Init, builds the connection, a scalar command and a data adapter before Page_Load uses
' them. Page_Load sends the browser back to Login.aspx when the session holds no account.
' Otherwise it opens the connection, reads the holder's name, fills the movements dataset ordered
' by QUINCENA, and binds the grid.
Imports System.Net.Mail

Public Class Menu
    Inherits System.Web.UI.Page

#Region " Código generado por el Diseñador de Web Forms "

    'El Diseñador de Web Forms requiere esta llamada.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim configurationAppSettings As System.Configuration.AppSettingsReader = New System.Configuration.AppSettingsReader
        Me.SCAhorro = New System.Data.SqlClient.SqlConnection
        Me.SCMAhorro = New System.Data.SqlClient.SqlCommand
        Me.SDAMovimientos = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.DsMovimientos1 = New FondoAhorro.DSMovimientos
        CType(Me.DsMovimientos1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SCAhorro
        '
        Me.SCAhorro.ConnectionString = CType(configurationAppSettings.GetValue("SCAhorro.ConnectionString", GetType(System.String)), String)
        '
        'SCMAhorro
        '
        Me.SCMAhorro.Connection = Me.SCAhorro
        '
        'SDAMovimientos
        '
        Me.SDAMovimientos.SelectCommand = Me.SqlSelectCommand1
        Me.SDAMovimientos.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "MOVIMIENTOS", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("PERIODO", "PERIODO"), New System.Data.Common.DataColumnMapping("IMP_INI", "IMP_INI"), New System.Data.Common.DataColumnMapping("RETIROS", "RETIROS"), New System.Data.Common.DataColumnMapping("DEPOSITOS", "DEPOSITOS"), New System.Data.Common.DataColumnMapping("INTERES", "INTERES"), New System.Data.Common.DataColumnMapping("IMP_FIN", "IMP_FIN")})})
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "SELECT PERIODO, IMP_INI, RETIROS, DEPOSITOS, INTERES, IMP_FIN FROM dbo.MOVIMIENTO" & _
        "S WHERE (CUENTA = @Cuenta) ORDER BY QUINCENA"
        Me.SqlSelectCommand1.Connection = Me.SCAhorro
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cuenta", System.Data.SqlDbType.Int, 4, "CUENTA"))
        '
        'DsMovimientos1
        '
        Me.DsMovimientos1.DataSetName = "DSMovimientos"
        Me.DsMovimientos1.Locale = New System.Globalization.CultureInfo("es-MX")
        CType(Me.DsMovimientos1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    'NOTA: el Diseñador de Web Forms requiere el siguiente marcador de posición de declaración.
    'No se debe eliminar o mover.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: el Diseñador de Web Forms requiere esta llamada de método
        'No la modifique con el editor de código.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents LblNota2 As System.Web.UI.WebControls.Label
    Protected WithEvents LblNota1 As System.Web.UI.WebControls.Label
    Protected WithEvents TxtCuenta As System.Web.UI.WebControls.TextBox
    Protected WithEvents LblError As System.Web.UI.WebControls.Label
    Protected WithEvents DGMovimientos As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ImgLogoConsejo As System.Web.UI.WebControls.Image
    Protected WithEvents LblNombre As System.Web.UI.WebControls.Label
    Protected WithEvents LblNomAhorradorTit As System.Web.UI.WebControls.Label
    Protected WithEvents LblEdoCuenta As System.Web.UI.WebControls.Label
    Protected WithEvents ImgLogoPJ As System.Web.UI.WebControls.Image
    Protected WithEvents SCAhorro As System.Data.SqlClient.SqlConnection
    Protected WithEvents SCMAhorro As System.Data.SqlClient.SqlCommand
    Protected WithEvents SDAMovimientos As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents DsMovimientos1 As FondoAhorro.DSMovimientos

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Postbacks skip all loading, so the grid keeps whatever it showed before.
        If Page.IsPostBack = False Then
            Try

                Session.Timeout = 120
                ' With a 120-minute timeout the header is 7205 seconds, so the browser reloads
                ' five seconds after the session expires, and that reload reaches the login check
                ' below.
                Response.AddHeader("Refresh", Convert.ToString((Session.Timeout * 60) + 5))
                ' A missing session value compares equal to 0 under late binding, so an expired
                ' session also takes this branch.
                If Session.Item("XCUENTA") = 0 Then
                    Response.Write("<script language='javascript'>self.parent.location='Login.aspx';</script>")
                    Exit Sub
                Else
                    TxtCuenta.Text = Session.Item("XCUENTA")
                End If

                SCAhorro.Open()
                'Obtiene el Nombre del Ahorrador
                SCMAhorro.CommandText = ""
                ' The shared command is reused, so old parameters are removed first to avoid a
                ' duplicate @CTA.
                SCMAhorro.Parameters.Clear()
                SCMAhorro.CommandText = "SELECT Nombre FROM NOMBRES WHERE Cuenta=@CTA"
                ' Val gives 0 for non-numeric text.
                SCMAhorro.Parameters.Add("@CTA", SqlDbType.Int).Value = Val(TxtCuenta.Text)
                LblNombre.Text = SCMAhorro.ExecuteScalar()
                'Obtiene los movimientos
                DsMovimientos1.Clear()
                ' Fill needs the designer-created @Cuenta parameter set first; rows go to the
                ' MOVIMIENTOS table through the table mapping.
                SDAMovimientos.SelectCommand.Parameters.Item("@Cuenta").Value = Val(TxtCuenta.Text)
                SDAMovimientos.Fill(DsMovimientos1)
                DGMovimientos.DataBind()
                SCAhorro.Close()

            Catch ex As Exception
                LblError.Text = ex.ToString
            Finally
                ' Runs after success or error; closing an already closed SqlConnection does
                ' nothing.
                SCAhorro.Close()
            End Try

        End If

    End Sub


End Class
