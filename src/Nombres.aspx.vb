''' <summary>
''' Administers savers' accounts stored in the NOMBRES, MOVIMIENTOS and PERIODOS tables. It lists or
''' searches holders in DG1, shows the selected holder's movements and offers the periods after the
''' latest recorded one. It also computes interest and closing balance, and saves or deletes
''' movements, new holders and NIP changes. Each handler opens the single connection SCAhorro, works
''' through a preconfigured adapter or the shared command SCMAhorro, rebinds grids and closes the
''' connection in Finally. State crosses postbacks in controls: TxtNoCuenta holds the account,
''' TxtQuincena and LblPeriodoTit the period, and TxtPagina whether DG1 shows the full list or a
''' search.
''' </summary>
Public Class Nombres
    Inherits System.Web.UI.Page

#Region " Código generado por el Diseñador de Web Forms "

    'El Diseñador de Web Forms requiere esta llamada.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim configurationAppSettings As System.Configuration.AppSettingsReader = New System.Configuration.AppSettingsReader
        Me.SCAhorro = New System.Data.SqlClient.SqlConnection
        Me.SCMAhorro = New System.Data.SqlClient.SqlCommand
        Me.SDADatos = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.DsDatos1 = New FondoAhorro.DSDatos
        Me.SDABusqueda = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand2 = New System.Data.SqlClient.SqlCommand
        Me.DsBusqueda1 = New FondoAhorro.DSBusqueda
        Me.SDAMovAdmin = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand3 = New System.Data.SqlClient.SqlCommand
        Me.SDAPeriodos = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand4 = New System.Data.SqlClient.SqlCommand
        Me.DsPeriodos1 = New FondoAhorro.DSPeriodos
        Me.DsMovAdmin1 = New FondoAhorro.DSMovAdmin
        CType(Me.DsDatos1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsBusqueda1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsPeriodos1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsMovAdmin1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SCAhorro
        '
        Me.SCAhorro.ConnectionString = CType(configurationAppSettings.GetValue("SCAhorro.ConnectionString", GetType(System.String)), String)
        '
        'SCMAhorro
        '
        Me.SCMAhorro.Connection = Me.SCAhorro
        '
        'SDADatos
        '
        Me.SDADatos.SelectCommand = Me.SqlSelectCommand1
        Me.SDADatos.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "NOMBRES", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("Nombre", "Nombre"), New System.Data.Common.DataColumnMapping("Cuenta", "Cuenta")})})
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "SELECT Nombre, Cuenta FROM dbo.NOMBRES ORDER BY Cuenta"
        Me.SqlSelectCommand1.Connection = Me.SCAhorro
        '
        'DsDatos1
        '
        Me.DsDatos1.DataSetName = "DSDatos"
        Me.DsDatos1.Locale = New System.Globalization.CultureInfo("es-MX")
        '
        'SDABusqueda
        '
        Me.SDABusqueda.SelectCommand = Me.SqlSelectCommand2
        Me.SDABusqueda.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "NOMBRES", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("Cuenta", "Cuenta"), New System.Data.Common.DataColumnMapping("Nombre", "Nombre")})})
        '
        'SqlSelectCommand2
        '
        Me.SqlSelectCommand2.CommandText = "SELECT Cuenta, Nombre FROM dbo.NOMBRES WHERE (Nombre LIKE '%' + @Nombre + '%') OR" & _
        "DER BY Cuenta"
        Me.SqlSelectCommand2.Connection = Me.SCAhorro
        Me.SqlSelectCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Nombre", System.Data.SqlDbType.VarChar, 150, "Nombre"))
        '
        'DsBusqueda1
        '
        Me.DsBusqueda1.DataSetName = "DSBusqueda"
        Me.DsBusqueda1.Locale = New System.Globalization.CultureInfo("es-MX")
        '
        'SDAMovAdmin
        '
        Me.SDAMovAdmin.SelectCommand = Me.SqlSelectCommand3
        Me.SDAMovAdmin.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "MOVIMIENTOS", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("PERIODO", "PERIODO"), New System.Data.Common.DataColumnMapping("IMP_INI", "IMP_INI"), New System.Data.Common.DataColumnMapping("RETIROS", "RETIROS"), New System.Data.Common.DataColumnMapping("DEPOSITOS", "DEPOSITOS"), New System.Data.Common.DataColumnMapping("INTERES", "INTERES"), New System.Data.Common.DataColumnMapping("IMP_FIN", "IMP_FIN"), New System.Data.Common.DataColumnMapping("QUINCENA", "QUINCENA")})})
        '
        'SqlSelectCommand3
        '
        Me.SqlSelectCommand3.CommandText = "SELECT PERIODO, IMP_INI, RETIROS, DEPOSITOS, INTERES, IMP_FIN, QUINCENA FROM dbo." & _
        "MOVIMIENTOS WHERE (CUENTA = @Cuenta) ORDER BY QUINCENA"
        Me.SqlSelectCommand3.Connection = Me.SCAhorro
        Me.SqlSelectCommand3.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cuenta", System.Data.SqlDbType.Int, 4, "CUENTA"))
        '
        'SDAPeriodos
        '
        Me.SDAPeriodos.SelectCommand = Me.SqlSelectCommand4
        Me.SDAPeriodos.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "PERIODOS", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("PERIODO", "PERIODO"), New System.Data.Common.DataColumnMapping("QUINCENA", "QUINCENA")})})
        '
        'SqlSelectCommand4
        '
        Me.SqlSelectCommand4.CommandText = "SELECT PERIODO, QUINCENA FROM dbo.PERIODOS WHERE (QUINCENA > @QUIN) ORDER BY QUIN" & _
        "CENA"
        Me.SqlSelectCommand4.Connection = Me.SCAhorro
        Me.SqlSelectCommand4.Parameters.Add(New System.Data.SqlClient.SqlParameter("@QUIN", System.Data.SqlDbType.Int, 4, "QUINCENA"))
        '
        'DsPeriodos1
        '
        Me.DsPeriodos1.DataSetName = "DSPeriodos"
        Me.DsPeriodos1.Locale = New System.Globalization.CultureInfo("es-MX")
        '
        'DsMovAdmin1
        '
        Me.DsMovAdmin1.DataSetName = "DSMovAdmin"
        Me.DsMovAdmin1.Locale = New System.Globalization.CultureInfo("es-MX")
        CType(Me.DsDatos1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsBusqueda1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsPeriodos1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsMovAdmin1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    ''' <summary>
    ''' Lists the periods whose QUINCENA is greater than the account's latest recorded one; picking
    ''' a row runs DGPeriodo_SelectedIndexChanged, which prepares the movement form.
    ''' </summary>
    Protected WithEvents DGPeriodo As System.Web.UI.WebControls.DataGrid
    Protected WithEvents LblNombre As System.Web.UI.WebControls.Label
    Protected WithEvents ICmdGuardar As System.Web.UI.WebControls.ImageButton
    Protected WithEvents TxtSalFin As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Holds the interest computed in TxtDepositos_TextChanged; it is formatted as currency after
    ''' the computation and checked with IsNumeric again before saving.
    ''' </summary>
    Protected WithEvents TxtInteres As System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtDepositos As System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtRetiros As System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtSalIni As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Carries the picked period's text from DGPeriodo into the PERIODO column of the insert in
    ''' ICmdGuardar_Click, where it is trimmed and upper-cased.
    ''' </summary>
    Protected WithEvents LblPeriodoTit As System.Web.UI.WebControls.Label
    Protected WithEvents LblSalFinTit As System.Web.UI.WebControls.Label
    Protected WithEvents LblInteresTit As System.Web.UI.WebControls.Label
    Protected WithEvents LblDepositosTit As System.Web.UI.WebControls.Label
    Protected WithEvents LblRetirosTit As System.Web.UI.WebControls.Label
    Protected WithEvents LblSalIniTit As System.Web.UI.WebControls.Label
    Protected WithEvents LblFechaTit As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Movement entry form; it is shown only after a period with a positive number is picked in
    ''' DGPeriodo and is hidden again after a save, a new selection or a new search.
    ''' </summary>
    Protected WithEvents PnlDatos As System.Web.UI.WebControls.Panel
    Protected WithEvents LblNota2 As System.Web.UI.WebControls.Label
    Protected WithEvents ICmdNuevo As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ICmdBuscar As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ICmdGNIP As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Pre-filled by CmdCambiarNIP_Click with the current NIP and written back by ICmdGNIP_Click.
    ''' </summary>
    Protected WithEvents TxtNewNIP As System.Web.UI.WebControls.TextBox
    Protected WithEvents LblNewNIPTit As System.Web.UI.WebControls.Label
    Protected WithEvents LblNombreNIPTit As System.Web.UI.WebControls.Label
    Protected WithEvents PnlNewNIP As System.Web.UI.WebControls.Panel
    Protected WithEvents ICmdGNombres As System.Web.UI.WebControls.ImageButton
    Protected WithEvents TxtNIP As System.Web.UI.WebControls.TextBox
    Protected WithEvents LblOtroNIPTit As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Account number for a new holder; ICmdNuevo_Click suggests one above the current maximum, and
    ''' ICmdGNombres_Click rejects it if NOMBRES already has it.
    ''' </summary>
    Protected WithEvents TxtCuenta As System.Web.UI.WebControls.TextBox
    Protected WithEvents LblOtraCuentaTit As System.Web.UI.WebControls.Label
    Protected WithEvents TxtNombre As System.Web.UI.WebControls.TextBox
    Protected WithEvents LblOtroNombreTit As System.Web.UI.WebControls.Label
    Protected WithEvents LblAccion1 As System.Web.UI.WebControls.Label
    Protected WithEvents PnlNuevo As System.Web.UI.WebControls.Panel
    Protected WithEvents LblNota As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holder grid, bound either to DsDatos1 (full list) or DsBusqueda1 (name search); on selection
    ''' cell 1 is read as the name and cell 2 as the account.
    ''' </summary>
    Protected WithEvents DG1 As System.Web.UI.WebControls.DataGrid
    Protected WithEvents TxtNombreBus As System.Web.UI.WebControls.TextBox
    Protected WithEvents LblError As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Account of the holder selected in DG1; every movement, period, NIP and delete query keys on
    ''' Val of this text, so DG1_SelectedIndexChanged has to run before those actions.
    ''' </summary>
    Protected WithEvents TxtNoCuenta As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Period number picked in DGPeriodo; the interest rule reads it, and the save stores it as
    ''' QUINCENA.
    ''' </summary>
    Protected WithEvents TxtQuincena As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' "N" while DG1 is bound to the full list and "S" while it is bound to search results; paging
    ''' and the NIP update read it to refill DG1 from the same source.
    ''' </summary>
    Protected WithEvents TxtPagina As System.Web.UI.WebControls.TextBox
    Protected WithEvents SCAhorro As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' Shared ad hoc command on SCAhorro; every use first empties CommandText and Parameters, so
    ''' parameters from an earlier statement do not carry over to the next one.
    ''' </summary>
    Protected WithEvents SCMAhorro As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Shows the selected account's MOVIMIENTOS rows ordered by QUINCENA; its delete command reads
    ''' the first cell of the clicked row as the quincena.
    ''' </summary>
    Protected WithEvents DGMovimientos As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Fills DsDatos1 with every holder ordered by account.
    ''' </summary>
    Protected WithEvents SDADatos As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents DsDatos1 As FondoAhorro.DSDatos
    Protected WithEvents SqlSelectCommand2 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SDABusqueda As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents DsBusqueda1 As FondoAhorro.DSBusqueda
    Protected WithEvents SDAMovAdmin As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents SDAPeriodos As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents SqlSelectCommand4 As System.Data.SqlClient.SqlCommand
    Protected WithEvents DsPeriodos1 As FondoAhorro.DSPeriodos
    ''' <summary>
    ''' Shown once a holder loads; it opens the NIP panel and then hides itself until the NIP is
    ''' saved or another holder is selected.
    ''' </summary>
    Protected WithEvents CmdCambiarNIP As System.Web.UI.WebControls.Button
    Protected WithEvents TxtNombreNIP As System.Web.UI.WebControls.TextBox
    Protected WithEvents SqlSelectCommand3 As System.Data.SqlClient.SqlCommand
    Protected WithEvents DsMovAdmin1 As FondoAhorro.DSMovAdmin
    Protected WithEvents LblAccion2 As System.Web.UI.WebControls.Label
    Protected WithEvents ICmdSalir As System.Web.UI.WebControls.ImageButton

    'NOTA: el Diseñador de Web Forms requiere el siguiente marcador de posición
    'No se debe eliminar o mover.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' InitializeComponent runs on every request, so the connection, adapters and typed datasets
    ''' are new objects on each postback. The connection string comes from the appSettings key
    ''' SCAhorro.ConnectionString. The adapters' table mappings send each result into the named
    ''' table of its typed dataset.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: el Diseñador de Web Forms requiere esta llamada de método
        'No la modifique con el editor de código.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs only on the first request: it binds DG1 to the full holder list on page 0 and marks
    ''' TxtPagina as "N"; on postbacks the event handlers do the binding.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            With Me
                Try
                    .TxtPagina.Text = "N"
                    .SCAhorro.Open()
                    .DG1.CurrentPageIndex = 0
                    .DsDatos1.Clear()
                    .DG1.DataSource = .DsDatos1
                    ' The grid's DataMember is set to the name of the dataset's first table, so
                    ' the grid binds to that table rather than to the dataset as a whole.
                    .DG1.DataMember = .DsDatos1.Tables(0).ToString
                    .SDADatos.Fill(.DsDatos1)
                    .DG1.DataBind()
                    .SCAhorro.Close()
                Catch ex As Exception
                    ' Any failure puts the full exception text in LblError; every handler in the
                    ' page follows this pattern.
                    .LblError.Text = ex.ToString
                Finally
                    ' Closing again in Finally also covers the exception path; closing a
                    ' SqlConnection that is already closed does not throw, so the earlier Close in
                    ' the Try causes no error.
                    .SCAhorro.Close()
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Loads the picked holder. It resets messages and panels, reads the account, shows the
    ''' movements, then lists the periods after the highest quincena already recorded.
    ''' </summary>
    Private Sub DG1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DG1.SelectedIndexChanged
        Dim quin As Integer = 0

        With Me
            Try
                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""
                .DGPeriodo.Visible = False
                .PnlDatos.Visible = False
                .PnlNuevo.Visible = False
                .PnlNewNIP.Visible = False

                ' Cell 2 of the selected row is read as the account; Val turns non-numeric text
                ' into 0.
                .TxtNoCuenta.Text = Val(.DG1.SelectedItem.Cells(2).Text)

                .SCAhorro.Open()

                'Cargar el Movimientos
                .DsMovAdmin1.Clear()
                ' The movements grid is refilled for this account before its item count decides
                ' which branch follows.
                .SDAMovAdmin.SelectCommand.Parameters("@Cuenta").Value = Val(.TxtNoCuenta.Text)
                .SDAMovAdmin.Fill(.DsMovAdmin1)
                .DGMovimientos.DataBind()

                .LblNombre.Visible = True
                .LblNombre.Text = .DG1.SelectedItem.Cells(1).Text

                'Carga la siguiente quincena
                If .DGMovimientos.Items.Count > 0 Then
                    .DGMovimientos.Visible = True

                    ' MAX(QUINCENA) is queried only when movements exist, so the scalar is a
                    ' number; without movements quin is set to 0 and every period above 0 is
                    ' offered.
                    .SCMAhorro.CommandText = ""
                    .SCMAhorro.Parameters.Clear()
                    .SCMAhorro.CommandText = "SELECT MAX(QUINCENA) FROM MOVIMIENTOS WHERE CUENTA=@CTA"
                    .SCMAhorro.Parameters.Add("@CTA", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                    quin = .SCMAhorro.ExecuteScalar
                Else
                    .DGMovimientos.Visible = False
                    quin = 0
                    .LblNota2.Text = "NO EXISTE NINGUN MOVIMIENTO DE ESTA CUENTA"
                End If

                ' A latest quincena below 24 lists the following periods; for example, a maximum
                ' of 10 lists those with QUINCENA greater than 10, while 24 or more hides
                ' DGPeriodo.
                If quin < 24 Then
                    ' Clearing the selection keeps a period picked for a previous holder from
                    ' showing as selected.
                    .DGPeriodo.SelectedIndex = -1
                    .DsPeriodos1.Clear()
                    .SDAPeriodos.SelectCommand.Parameters("@QUIN").Value = quin
                    .SDAPeriodos.Fill(.DsPeriodos1)
                    .DGPeriodo.DataBind()
                    .DGPeriodo.Visible = True
                Else
                    .DGPeriodo.Visible = False
                End If

                .SCAhorro.Close()
                ' The NIP button appears only after the holder has loaded without error, since an
                ' exception skips this line.
                .CmdCambiarNIP.Visible = True
            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Recomputes interest and closing balance when the deposit text changes. The closing balance
    ''' is opening + deposits - withdrawals + interest, and the interest is based on the opening
    ''' balance alone.
    ''' </summary>
    Private Sub TxtDepositos_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtDepositos.TextChanged
        Dim errores As Integer = 0

        With Me
            Try
                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""
                ' Each missing or non-numeric amount adds a paragraph to LblNota2; errores only
                ' records that at least one check failed, and the heading is prefixed afterwards.
                If IsNumeric(.TxtSalIni.Text) = False Then
                    .LblNota2.Text = .LblNota2.Text & "<P>SALDO INICIAL</P>"
                    errores = 1
                End If
                If IsNumeric(.TxtDepositos.Text) = False Then
                    .LblNota2.Text = .LblNota2.Text & "<P>DEPOSITO</P>"
                    errores = 1
                End If
                If IsNumeric(.TxtRetiros.Text) = False Then
                    .LblNota2.Text = .LblNota2.Text & "<P>RETIRO</P>"
                    errores = 1
                End If

                If errores = 1 Then
                    .LblNota2.Text = "DATOS DALTANTES..." & .LblNota2.Text
                Else
                    ' Example: opening 1000, deposits 200 and withdrawals 50 give newsalin 1150.
                    Dim newsalin As Double = CDbl(Me.TxtSalIni.Text) + CDbl(Me.TxtDepositos.Text) - CDbl(Me.TxtRetiros.Text)
                    ' A quincena below 4 uses factor 5.9 and any other uses 6.5, in opening / 100
                    ' * factor / 360 * 14. For an opening of 1000 that is 59/360*14 ≈ 2.2944 or
                    ' 65/360*14 ≈ 2.5278. An empty TxtQuincena reads as 0 and takes the first
                    ' branch.
                    If Val(.TxtQuincena.Text) < 4 Then
                        .TxtInteres.Text = CDbl(.TxtSalIni.Text) / 100 * 5.9 / 360 * 14
                    Else
                        .TxtInteres.Text = CDbl(.TxtSalIni.Text) / 100 * 6.5 / 360 * 14
                    End If
                    ' Val reads the interest while it is still the plain number written just
                    ' above, which is why the currency formatting comes only afterwards; in the
                    ' example 1150 + 2.2944 = 1152.2944.
                    .TxtSalFin.Text = newsalin + Val(Me.TxtInteres.Text)
                    ' Both results become currency strings in the current culture, so the example
                    ' shows 1152.29 with the culture's symbol and separators.
                    .TxtInteres.Text = Format(Val(.TxtInteres.Text), "C")
                    .TxtSalFin.Text = Format(Val(.TxtSalFin.Text), "C")
                End If
            Catch ex As Exception
                .LblError.Text = ex.ToString
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Saves the form as a new MOVIMIENTOS row for TxtNoCuenta and TxtQuincena. It then reloads the
    ''' movements and the remaining periods, so the saved period drops out of DGPeriodo.
    ''' </summary>
    Private Sub ICmdGuardar_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ICmdGuardar.Click
        Dim update As Integer = 0
        Dim errores As Integer = 0

        With Me
            Try

                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""

                ' All five amounts are checked before anything is written; a failure only lists
                ' the fields and leaves the tables unchanged.
                If IsNumeric(.TxtSalIni.Text) = False Then
                    .LblNota2.Text = .LblNota2.Text & "<p>SALDO INICIAL</p>"
                    errores = 1
                End If

                If IsNumeric(.TxtRetiros.Text) = False Then
                    .LblNota2.Text = .LblNota2.Text & "<p>RETIROS</p>"
                    errores = 1
                End If

                If IsNumeric(.TxtDepositos.Text) = False Then
                    .LblNota2.Text = .LblNota2.Text & "<p>DEPÓSITOS</p>"
                    errores = 1
                End If

                If IsNumeric(.TxtInteres.Text) = False Then
                    .LblNota2.Text = .LblNota2.Text & "<p>INTERESES</p>"
                    errores = 1
                End If

                If IsNumeric(.TxtSalFin.Text) = False Then
                    .LblNota2.Text = .LblNota2.Text & "<p>SALDO FINAL</p>"
                    errores = 1
                End If

                If errores = 1 Then
                    .LblNota2.Text = "DATOS INVALIDOS EN..." & .LblNota2.Text
                Else
                    .SCAhorro.Open()
                    ' The insert repeats until ExecuteNonQuery reports an affected row; an
                    ' exception leaves the loop through the Catch.
                    While update <= 0
                        .SCMAhorro.CommandText = ""
                        .SCMAhorro.Parameters.Clear()
                        .SCMAhorro.CommandText = "INSERT INTO MOVIMIENTOS (CUENTA,QUINCENA,PERIODO,IMP_INI,RETIROS,DEPOSITOS,INTERES,IMP_FIN) VALUES (@CTA,@QUIN,@PERIO,@INI,@RET,@DEP,@INT,@FIN)"
                        .SCMAhorro.Parameters.Add("@CTA", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                        .SCMAhorro.Parameters.Add("@QUIN", SqlDbType.Int).Value = Val(.TxtQuincena.Text)
                        ' PERIODO comes from the label set when the period was picked, and the
                        ' account and quincena come from the text boxes set by the two grid
                        ' selections.
                        .SCMAhorro.Parameters.Add("@PERIO", SqlDbType.VarChar).Value = .LblPeriodoTit.Text.Trim.ToUpper
                        .SCMAhorro.Parameters.Add("@INI", SqlDbType.Money).Value = CDbl(Me.TxtSalIni.Text)
                        .SCMAhorro.Parameters.Add("@RET", SqlDbType.Money).Value = CDbl(Me.TxtRetiros.Text)
                        .SCMAhorro.Parameters.Add("@DEP", SqlDbType.Money).Value = CDbl(Me.TxtDepositos.Text)
                        .SCMAhorro.Parameters.Add("@INT", SqlDbType.Money).Value = CDbl(Me.TxtInteres.Text)
                        .SCMAhorro.Parameters.Add("@FIN", SqlDbType.Money).Value = CDbl(Me.TxtSalFin.Text)
                        update = .SCMAhorro.ExecuteNonQuery
                    End While

                    If update > 0 Then
                        Dim quin As Integer = 0
                        .PnlDatos.Visible = False
                        .DsMovAdmin1.Clear()
                        .SDAMovAdmin.SelectCommand.Parameters("@Cuenta").Value = Val(.TxtNoCuenta.Text)
                        .SDAMovAdmin.Fill(.DsMovAdmin1)
                        .DGMovimientos.DataBind()
                        If .DGMovimientos.Items.Count > 0 Then
                            .DGMovimientos.Visible = True
                        Else
                            .DGMovimientos.Visible = False
                            .LblNota2.Text = "NO EXISTE NINGUN MOVIMIENTO DE ESTA CUENTA"
                        End If
                        .SCMAhorro.CommandText = ""
                        .SCMAhorro.Parameters.Clear()
                        .SCMAhorro.CommandText = "SELECT MAX(QUINCENA) FROM MOVIMIENTOS WHERE CUENTA=@CTA"
                        .SCMAhorro.Parameters.Add("@CTA", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                        ' At least one movement now exists for the account, so MAX returns a
                        ' number for the period refresh below.
                        quin = .SCMAhorro.ExecuteScalar

                        ' Same rule as on selection: only a maximum below 24 lists the later
                        ' periods.
                        If quin < 24 Then
                            .DsPeriodos1.Clear()
                            .SDAPeriodos.SelectCommand.Parameters("@QUIN").Value = quin
                            .SDAPeriodos.Fill(.DsPeriodos1)
                            .DGPeriodo.DataBind()
                            .DGPeriodo.Visible = True
                        Else
                            .DGPeriodo.Visible = False
                        End If
                    Else
                        .LblNota.Text = "ERROR, NO SE PUDO GUARDAR INTENTE DE NUEVO"
                    End If
                    .SCAhorro.Close()
                End If
            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Resets the holder view and rebinds DG1, either to the full list when the search box is empty
    ''' or to a substring name search. It records which one in TxtPagina for paging and the NIP
    ''' refresh.
    ''' </summary>
    Private Sub ICmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ICmdBuscar.Click

        With Me
            Try
                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""
                .TxtPagina.Text = "N"
                .LblNombre.Visible = False
                .DGMovimientos.Visible = False
                .DGPeriodo.Visible = False
                .PnlDatos.Visible = False
                .DG1.SelectedIndex = -1
                .PnlNewNIP.Visible = False
                .PnlNuevo.Visible = False
                .CmdCambiarNIP.Visible = False
                ' Page 0 is forced because the new result set may have fewer pages than the one
                ' shown before.
                .DG1.CurrentPageIndex = 0

                .SCAhorro.Open()
                'OBTENER NOMBRES EXISTENTES
                If .TxtNombreBus.Text.Trim = "" Then
                    .DsDatos1.Clear()
                    .DG1.DataSource = .DsDatos1
                    .DG1.DataMember = .DsDatos1.Tables(0).ToString
                    .SDADatos.Fill(.DsDatos1)
                    .DG1.DataBind()

                    If .DG1.Items.Count > 0 Then
                        .DG1.Visible = True
                        .TxtPagina.Text = "N"
                    Else
                        .DG1.Visible = False
                    End If
                Else
                    .DsBusqueda1.Clear()
                    .DG1.DataSource = .DsBusqueda1
                    .DG1.DataMember = .DsBusqueda1.Tables(0).ToString
                    ' The trimmed text becomes @Nombre inside LIKE '%' + @Nombre + '%', so "ana"
                    ' matches any name that contains it.
                    .SDABusqueda.SelectCommand.Parameters("@Nombre").Value = .TxtNombreBus.Text.Trim
                    .SDABusqueda.Fill(.DsBusqueda1)
                    .DG1.DataBind()

                    If .DG1.Items.Count > 0 Then
                        .DG1.Visible = True
                        ' The mode is "S" only when the search found rows; with no match TxtPagina
                        ' keeps the "N" set at the top of the handler.
                        .TxtPagina.Text = "S"
                    Else
                        .LblNota.Text = "NO EXISTEN COINCIDENCIAS"
                        .DG1.Visible = False
                    End If
                End If
                .SCAhorro.Close()
            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Prepares the movement form for the picked period. It zeroes the amounts and takes the
    ''' opening balance from this account's IMP_FIN for the previous quincena when that row exists.
    ''' </summary>
    Private Sub DGPeriodo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGPeriodo.SelectedIndexChanged
        Dim QUINCENA As Integer = 0

        With Me
            Try
                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""
                .TxtRetiros.Text = Format(CDbl(0), "C")
                .TxtDepositos.Text = Format(CDbl(0), "C")
                .TxtInteres.Text = Format(CDbl(0), "C")
                .TxtSalFin.Text = Format(CDbl(0), "C")
                .PnlDatos.Visible = False
                'OBTENER NOMBRE SELECCIONADO
                .LblPeriodoTit.Text = .DGPeriodo.SelectedItem.Cells(1).Text
                .TxtQuincena.Text = .DGPeriodo.SelectedItem.Cells(2).Text
                ' Example: picking quincena 5 looks up quincena 4; picking 1 gives 0, which is
                ' raised to 1, so the lookup targets quincena 1 itself.
                QUINCENA = Val(.TxtQuincena.Text) - 1
                If QUINCENA = 0 Then
                    QUINCENA = 1
                End If

                ' A period text of 0 or a non-numeric text gives -1 and lands in the Else branch:
                ' the opening balance is zeroed and PnlDatos stays hidden.
                If QUINCENA >= 1 Then
                    Dim existe As Integer = 0

                    .SCAhorro.Open()
                    .SCMAhorro.CommandText = ""
                    .SCMAhorro.Parameters.Clear()
                    .SCMAhorro.CommandText = "SELECT COUNT(CUENTA) FROM MOVIMIENTOS WHERE QUINCENA = @Quincena AND Cuenta = @Cuenta"
                    .SCMAhorro.Parameters.Add("@Cuenta", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                    .SCMAhorro.Parameters.Add("@Quincena", SqlDbType.Int).Value = QUINCENA
                    ' The COUNT runs first so the IMP_FIN query only runs when a row exists; with
                    ' no previous movement the opening balance is 0.
                    existe = .SCMAhorro.ExecuteScalar
                    If existe > 0 Then
                        .SCMAhorro.CommandText = ""
                        .SCMAhorro.Parameters.Clear()
                        .SCMAhorro.CommandText = "SELECT IMP_FIN FROM MOVIMIENTOS WHERE QUINCENA=@QUIN AND CUENTA=@CTA"
                        .SCMAhorro.Parameters.Add("@QUIN", SqlDbType.Int).Value = QUINCENA
                        .SCMAhorro.Parameters.Add("@CTA", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                        ' The Money value is first written as plain text so Val can read it, and
                        ' is then reformatted as currency.
                        .TxtSalIni.Text = .SCMAhorro.ExecuteScalar
                        .TxtSalIni.Text = Format(Val(.TxtSalIni.Text), "C")
                    Else
                        .TxtSalIni.Text = Format(CDbl(0), "C")
                    End If

                    .PnlDatos.Visible = True
                    .SCAhorro.Close()
                Else
                    .TxtSalIni.Text = Format(CDbl(0), "C")
                End If
            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Opens the new-holder panel and suggests the next account number. With holders present it is
    ''' MAX(CUENTA)+1, so 57 becomes 58; with an empty table TxtCuenta keeps whatever it already
    ''' held.
    ''' </summary>
    Private Sub ICmdNuevo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ICmdNuevo.Click
        With Me
            Try
                Dim existe As Integer = 0
                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""
                .TxtNombreBus.Text = ""
                .PnlDatos.Visible = False
                .DGMovimientos.Visible = False
                .DGPeriodo.Visible = False
                .LblNombre.Visible = False
                .PnlNuevo.Visible = True
                .PnlNewNIP.Visible = False
                .CmdCambiarNIP.Visible = False
                .DG1.SelectedIndex = -1
                .SCAhorro.Open()

                .SCMAhorro.CommandText = ""
                .SCMAhorro.Parameters.Clear()
                .SCMAhorro.CommandText = "SELECT COUNT(CUENTA) FROM NOMBRES"
                ' Counting first means MAX is only read when NOMBRES has rows, so it returns a
                ' number.
                existe = .SCMAhorro.ExecuteScalar
                If existe > 0 Then
                    Dim cta As Integer = 0
                    .SCMAhorro.CommandText = ""
                    .SCMAhorro.Parameters.Clear()
                    .SCMAhorro.CommandText = "SELECT MAX(CUENTA) FROM NOMBRES"
                    cta = .SCMAhorro.ExecuteScalar
                    .TxtCuenta.Text = CStr(cta + 1)
                End If
                .SCAhorro.Close()
            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Validates name, account and NIP, refuses an account already in NOMBRES, inserts the holder
    ''' and reloads DG1 with the full list.
    ''' </summary>
    Private Sub ICmdGNombres_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ICmdGNombres.Click
        Dim errores As Integer = 0
        Dim update As Integer = 0

        With Me
            Try
                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""
                .TxtNombreBus.Text = ""
                ' Each failed field adds a paragraph to LblNota, and the heading is prefixed
                ' afterwards so it appears above the list.
                If .TxtNombre.Text.Trim = "" Then
                    .LblNota.Text = .LblNota.Text & "<p>NOMBRE</p>"
                    errores = 1
                End If

                If IsNumeric(.TxtCuenta.Text) = False Then
                    .LblNota.Text = .LblNota.Text & "<p>NÚMERO DE CUENTA</p>"
                    errores = 1
                End If

                If .TxtNIP.Text.Trim = "" Then
                    .LblNota.Text = .LblNota.Text & "<p>NIP</p>"
                    errores = 1
                End If

                If errores = 1 Then
                    .LblNota.Text = "DATOS FALTANTES DEL NUEVO AHORRADOR..." & .LblNota.Text
                Else
                    Dim existe As Integer = 0

                    .SCAhorro.Open()

                    .SCMAhorro.CommandText = ""
                    .SCMAhorro.Parameters.Clear()
                    .SCMAhorro.CommandText = "SELECT COUNT(CUENTA) FROM NOMBRES WHERE CUENTA = @Cuenta"
                    .SCMAhorro.Parameters.Add("@Cuenta", SqlDbType.Int).Value = Val(.TxtCuenta.Text)
                    ' The duplicate check runs just before the insert; a taken number only shows a
                    ' message and leaves the panel open.
                    existe = .SCMAhorro.ExecuteScalar

                    If existe > 0 Then
                        .LblNota.Text = "NÚMERO DE CUENTA YA ASIGNADO"
                    Else
                        ' As with the movement save, the insert repeats until a row is reported
                        ' affected.
                        While update <= 0
                            .SCMAhorro.CommandText = ""
                            .SCMAhorro.Parameters.Clear()
                            .SCMAhorro.CommandText = "INSERT INTO NOMBRES (CUENTA,NOMBRE,NIP) VALUES (@Cuenta,@Nombre,@NIP)"
                            .SCMAhorro.Parameters.Add("@Cuenta", SqlDbType.Int).Value = Val(.TxtCuenta.Text)
                            .SCMAhorro.Parameters.Add("@Nombre", SqlDbType.VarChar).Value = .TxtNombre.Text.Trim
                            .SCMAhorro.Parameters.Add("@NIP", SqlDbType.VarChar).Value = .TxtNIP.Text.Trim
                            update = .SCMAhorro.ExecuteNonQuery
                        End While

                        If update > 0 Then
                            .DsDatos1.Clear()
                            .DG1.DataSource = .DsDatos1
                            .DG1.DataMember = .DsDatos1.Tables(0).ToString
                            .SDADatos.Fill(.DsDatos1)
                            .DG1.DataBind()
                            ' After the insert DG1 shows the full list, so paging is switched to
                            ' that source as well.
                            .TxtPagina.Text = "N"
                            .LblNota.Text = "REGISTRO DE AHORRADOR GUARDADO"
                            .PnlNuevo.Visible = False
                        Else
                            .LblNota.Text = "ERROR, NO SE PUDO GUARDAR INTENTE DE NUEVO"
                            .PnlNuevo.Visible = True
                        End If
                    End If
                    .SCAhorro.Close()
                End If
            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' After checking that the name and NIP boxes are not blank, writes the edited name and new NIP
    ''' to the NOMBRES row of TxtNoCuenta. It then refreshes DG1 in its current mode, the movements
    ''' and the periods.
    ''' </summary>
    Private Sub ICmdGNIP_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ICmdGNIP.Click
        With Me
            Try
                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""
                If .TxtNombreNIP.Text.Trim = "" Then
                    .LblNota.Text = "INGRESE EL NOMBRE DEL AHORRADOR"
                Else
                    If .TxtNewNIP.Text.Trim = "" Then
                        .LblNota.Text = "INGRESE EL NUEVO NIP"
                    Else
                        Dim update As Integer = 0

                        .SCAhorro.Open()

                        If update <= 0 Then
                            .SCMAhorro.CommandText = ""
                            .SCMAhorro.Parameters.Clear()
                            .SCMAhorro.CommandText = "UPDATE NOMBRES SET NIP = @NIP, Nombre = @Nombre WHERE CUENTA = @Cuenta"
                            .SCMAhorro.Parameters.Add("@NIP", SqlDbType.VarChar).Value = .TxtNewNIP.Text.Trim
                            .SCMAhorro.Parameters.Add("@Nombre", SqlDbType.VarChar).Value = .TxtNombreNIP.Text.Trim
                            .SCMAhorro.Parameters.Add("@Cuenta", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                            update = .SCMAhorro.ExecuteNonQuery
                        End If

                        If update > 0 Then
                            Dim quin As Integer = 0
                            'OBTENER NOMBRES EXISTENTES
                            If .TxtPagina.Text = "N" Then
                                .DsDatos1.Clear()
                                .DG1.DataSource = .DsDatos1
                                .DG1.DataMember = .DsDatos1.Tables(0).ToString
                                .SDADatos.Fill(.DsDatos1)
                            Else
                                .DsBusqueda1.Clear()
                                .DG1.DataSource = .DsBusqueda1
                                .DG1.DataMember = .DsBusqueda1.Tables(0).ToString
                                .SDABusqueda.SelectCommand.Parameters("@Nombre").Value = .TxtNombreNIP.Text.Trim
                                .SDABusqueda.Fill(.DsBusqueda1)
                                .TxtNombreBus.Text = .TxtNombreNIP.Text.Trim
                            End If
                            .DG1.DataBind()

                            If .DG1.Items.Count > 0 Then
                                .DG1.Visible = True
                            Else
                                .DG1.Visible = False
                            End If

                            'CARGAR MOVIMIENTOS DEL AHORRADOR
                            .DsMovAdmin1.Clear()
                            .SDAMovAdmin.SelectCommand.Parameters("@Cuenta").Value = Val(.TxtNoCuenta.Text)
                            .SDAMovAdmin.Fill(.DsMovAdmin1)
                            .DGMovimientos.DataBind()

                            If .DGMovimientos.Items.Count > 0 Then
                                .DGMovimientos.Visible = True
                            Else
                                .DGMovimientos.Visible = False
                                .LblNota2.Text = "NO EXISTE NINGUN MOVIMIENTO DE ESTA CUENTA"
                            End If

                            .SCMAhorro.CommandText = ""
                            .SCMAhorro.Parameters.Clear()
                            .SCMAhorro.CommandText = "SELECT MAX(QUINCENA) FROM MOVIMIENTOS WHERE CUENTA=@CTA"
                            .SCMAhorro.Parameters.Add("@CTA", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                            ' Val of ToString covers an account without movements: MAX returns
                            ' DBNull, whose text is empty, and Val of that is 0, so all periods
                            ' above 0 are listed.
                            quin = Val(.SCMAhorro.ExecuteScalar.ToString)

                            'Cargar siguiente quincena para actualizar movimientos
                            If quin < 24 Then
                                .DsPeriodos1.Clear()
                                .SDAPeriodos.SelectCommand.Parameters("@QUIN").Value = quin
                                .SDAPeriodos.Fill(.DsPeriodos1)
                                .DGPeriodo.DataBind()
                                .DGPeriodo.Visible = True
                            Else
                                .DGPeriodo.Visible = False
                            End If

                            .PnlNewNIP.Visible = False
                            .CmdCambiarNIP.Visible = True
                            .LblNota.Text = "NIP ACTUALIZADO"
                        Else
                            .LblNota.Text = "ERROR, NO SE PUDO ACTUALIZAR INTENTE DE NUEVO"
                            .PnlNewNIP.Visible = True
                            .CmdCambiarNIP.Visible = False
                        End If

                        .SCAhorro.Close()
                    End If
                End If

            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Fills the NIP panel with the selected account's current name and NIP from two scalar
    ''' queries, shows the panel and hides this button.
    ''' </summary>
    Private Sub CmdCambiarNIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCambiarNIP.Click
        With Me
            Try

                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""
                .TxtNewNIP.Text = ""

                .SCAhorro.Open()

                .SCMAhorro.CommandText = ""
                .SCMAhorro.Parameters.Clear()
                .SCMAhorro.CommandText = "SELECT Nombre FROM NOMBRES WHERE CUENTA=@Cuenta"
                .SCMAhorro.Parameters.Add("@Cuenta", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                .TxtNombreNIP.Text = .SCMAhorro.ExecuteScalar

                .SCMAhorro.CommandText = ""
                .SCMAhorro.Parameters.Clear()
                .SCMAhorro.CommandText = "SELECT NIP FROM NOMBRES WHERE CUENTA=@Cuenta"
                .SCMAhorro.Parameters.Add("@Cuenta", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                .TxtNewNIP.Text = .SCMAhorro.ExecuteScalar

                .SCAhorro.Close()

                .PnlNewNIP.Visible = True
                .CmdCambiarNIP.Visible = False

            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Moves DG1 to the requested page and refills it from the source it showed before, chosen by
    ''' TxtPagina; search mode reuses the text still in TxtNombreBus.
    ''' </summary>
    Private Sub DG1_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DG1.PageIndexChanged
        With Me
            Try
                .LblError.Text = ""
                .LblNota.Text = ""
                .LblNota2.Text = ""
                .SCAhorro.Open()
                .DG1.SelectedIndex = -1
                ' The new page index is set before DataBind so the binding renders that page;
                ' SelectedIndex is cleared so no row on the new page shows as selected.
                .DG1.CurrentPageIndex = e.NewPageIndex
                .DsDatos1.Clear()
                ' Both datasets are emptied, and only the one matching TxtPagina is refilled
                ' below.
                .DsBusqueda1.Clear()

                If .TxtPagina.Text = "S" Then
                    .DG1.DataSource = .DsBusqueda1
                    .DG1.DataMember = .DsBusqueda1.Tables(0).ToString
                    .SDABusqueda.SelectCommand.Parameters("@Nombre").Value = .TxtNombreBus.Text.Trim
                    .SDABusqueda.Fill(.DsBusqueda1)
                Else
                    .DG1.DataSource = .DsDatos1
                    .DG1.DataMember = .DsDatos1.Tables(0).ToString
                    .SDADatos.Fill(.DsDatos1)
                End If

                .DG1.DataBind()
                .SCAhorro.Close()
            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Registers a client script that calls window.close when the page renders; the key check keeps
    ''' the block from being registered twice in one response.
    ''' </summary>
    Private Sub ICmdSalir_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ICmdSalir.Click
        Dim csname1 As String = "clientScript"
        Dim js As String = "<script LANGUAJE=JavaScript> window.close();</script>"
        If Not (IsClientScriptBlockRegistered(csname1)) Then
            RegisterClientScriptBlock(csname1, js)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the account's movement whose quincena is read from the first cell of the clicked
    ''' row. It then reloads the movements and the periods after the new maximum, so a deleted
    ''' period can be entered again.
    ''' </summary>
    Private Sub DGMovimientos_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DGMovimientos.DeleteCommand
        Dim Elimino As Integer = 0
        Dim quin As Integer = 0

        With Me
            Try
                .SCAhorro.Open()
                If Elimino <= 0 Then
                    .SCMAhorro.CommandText = ""
                    .SCMAhorro.Parameters.Clear()
                    .SCMAhorro.CommandText = "DELETE MOVIMIENTOS WHERE CUENTA = @Cuenta AND QUINCENA = @Quin"
                    .SCMAhorro.Parameters.Add("@Cuenta", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                    .SCMAhorro.Parameters.Add("@Quin", SqlDbType.Int).Value = Val(e.Item.Cells(0).Text)
                    Elimino = .SCMAhorro.ExecuteNonQuery
                End If

                .DsMovAdmin1.Clear()
                .SDAMovAdmin.SelectCommand.Parameters("@Cuenta").Value = Val(.TxtNoCuenta.Text)
                .SDAMovAdmin.Fill(.DsMovAdmin1)
                .DGMovimientos.DataBind()

                If .DGMovimientos.Items.Count > 0 Then
                    .DGMovimientos.Visible = True
                Else
                    .DGMovimientos.Visible = False
                    .LblNota2.Text = "NO EXISTE NINGUN MOVIMIENTO DE ESTA CUENTA"
                End If
                .SCMAhorro.CommandText = ""
                .SCMAhorro.Parameters.Clear()
                .SCMAhorro.CommandText = "SELECT MAX(QUINCENA) FROM MOVIMIENTOS WHERE CUENTA=@CTA"
                .SCMAhorro.Parameters.Add("@CTA", SqlDbType.Int).Value = Val(.TxtNoCuenta.Text)
                ' After the last movement is deleted MAX yields DBNull; its empty text gives Val
                ' 0, and the whole period list returns.
                quin = Val(.SCMAhorro.ExecuteScalar.ToString)

                If quin < 24 Then
                    .DsPeriodos1.Clear()
                    .SDAPeriodos.SelectCommand.Parameters("@QUIN").Value = quin
                    .SDAPeriodos.Fill(.DsPeriodos1)
                    .DGPeriodo.DataBind()
                    .DGPeriodo.Visible = True
                Else
                    .DGPeriodo.Visible = False
                End If
                .SCAhorro.Close()
            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Selecting a movement row takes no action; movement entry starts from a period picked in
    ''' DGPeriodo.
    ''' </summary>
    Private Sub DGMovimientos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGMovimientos.SelectedIndexChanged

    End Sub
End Class
