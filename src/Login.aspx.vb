''' <summary>
''' Checks a saver's account number and NIP against the NOMBRES table. When they match, it keeps the
''' account in the session and sends the browser to TasaInter_s.aspx. Page_Init runs
''' InitializeComponent, which builds one connection, with its string taken from the app setting
''' SCAhorro.ConnectionString, and one command bound to that connection. CmdEntrar_Click reuses the
''' command, clearing its text and parameters first. It opens the connection only once the account
''' is numeric and closes it in Finally.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

#Region " Código generado por el Diseñador de Web Forms "

    'El Diseñador de Web Forms requiere esta llamada.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim configurationAppSettings As System.Configuration.AppSettingsReader = New System.Configuration.AppSettingsReader
        Me.SCAhorro = New System.Data.SqlClient.SqlConnection
        Me.SCMAhorro = New System.Data.SqlClient.SqlCommand
        '
        'SCAhorro
        '
        Me.SCAhorro.ConnectionString = CType(configurationAppSettings.GetValue("SCAhorro.ConnectionString", GetType(System.String)), String)
        '
        'SCMAhorro
        '
        Me.SCMAhorro.Connection = Me.SCAhorro

    End Sub
    Protected WithEvents TxtCuenta As System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtNIP As System.Web.UI.WebControls.TextBox
    Protected WithEvents CmdEntrar As System.Web.UI.WebControls.Button
    Protected WithEvents LblNota As System.Web.UI.WebControls.Label
    Protected WithEvents LblError As System.Web.UI.WebControls.Label
    Protected WithEvents SCAhorro As System.Data.SqlClient.SqlConnection
    Protected WithEvents SCMAhorro As System.Data.SqlClient.SqlCommand

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: el Diseñador de Web Forms requiere esta llamada de método
        'No la modifique con el editor de código.
        InitializeComponent()
    End Sub

#End Region

    Private Sub CmdEntrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdEntrar.Click
        Dim existe As Integer = 0

        With Me
            Try
                .LblError.Text = ""
                .LblNota.Text = ""
                ' Text such as "" or "abc" never reaches the database; only the prompt is shown.
                If IsNumeric(.TxtCuenta.Text) = False Then
                    .LblNota.Text = "INGRESE SU NÚMERO DE CUENTA"
                Else
                    .SCAhorro.Open()
                    .SCMAhorro.CommandText = ""
                    .SCMAhorro.Parameters.Clear()
                    .SCMAhorro.CommandText = "SELECT COUNT(CUENTA) FROM NOMBRES WHERE CUENTA = @Cuenta AND NIP = @NIP"
                    .SCMAhorro.Parameters.Add("@Cuenta", SqlDbType.Int).Value = Val(.TxtCuenta.Text)
                    ' Trimming means spaces typed around the NIP don't stop it from matching.
                    .SCMAhorro.Parameters.Add("@NIP", SqlDbType.VarChar).Value = .TxtNIP.Text.Trim
                    existe = .SCMAhorro.ExecuteScalar

                    If existe > 0 Then
                        Session.Item("XCUENTA") = CInt(Val(.TxtCuenta.Text))
                        ' Passing False skips Response.End, so no ThreadAbortException reaches the
                        ' Catch, and Finally still closes the connection.
                        Response.Redirect("TasaInter_s.aspx", False)
                    Else
                        .LblNota.Text = "CUENTA O NIP INCORRECTOS"
                    End If
                End If
            Catch ex As Exception
                .LblError.Text = ex.ToString
            Finally
                .SCAhorro.Close()
            End Try
        End With
    End Sub
End Class
