Imports Xunit

' A saver's log-in (Login.aspx) and statement (TasaInter_s.aspx).
<Collection("Sitio")>
Public Class LoginTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test has its own cookies and session.
    ''' </summary>
    Private ReadOnly b As New Browser()

    <Fact>
    Public Sub LogInWithTheRightNIPShowsTheStatement()
        b.Open("Nombres.aspx")
        Dim account = b.AddSaver("IRMA ESTADO", "4321")
        b.SelectSaver("IRMA ESTADO")
        b.Capture(10, "300")
        b.Capture(11, "200")

        b.Open("Login.aspx")
        ' A plain button posts its name with its caption, which raises CmdEntrar.Click.
        b.Post("TxtCuenta", account, "TxtNIP", "4321", "CmdEntrar", "Entrar")
        Assert.Equal("IRMA ESTADO", b.Text("LblNombre"))
        Assert.Equal({"2A MAYO", "1A JUNIO"}, b.Cells("DGMovimientos", 0))
        ' The final balances are 300 and then 300 + 200 plus 0.76 of interest.
        Assert.Equal({"$300.00", "$500.76"}, b.Cells("DGMovimientos", 5))
    End Sub

    <Fact>
    Public Sub AWrongNIPOrAccountIsRefused()
        b.Open("Nombres.aspx")
        Dim account = b.AddSaver("JUAN RECHAZO", "1111")
        b.Open("Login.aspx")
        b.Post("TxtCuenta", account, "TxtNIP", "9999", "CmdEntrar", "Entrar")
        Assert.Equal("CUENTA O NIP INCORRECTOS", b.Text("LblNota"))
        ' The refusal leaves the browser on Login.aspx instead of redirecting it.
        Assert.Contains("action=""Login.aspx""", b.Html)
        b.Post("TxtCuenta", "", "TxtNIP", "1111", "CmdEntrar", "Entrar")
        Assert.Equal("INGRESE SU NÚMERO DE CUENTA", b.Text("LblNota"))
    End Sub

    <Fact>
    Public Sub TheStatementWithoutLogInSendsToLogIn()
        b.Open("TasaInter_s.aspx")
        ' Without a logged-in account the page sends only a script that moves the top frame to
        ' Login.aspx.
        Assert.StartsWith("<script language='javascript'>self.parent.location='Login.aspx';</script>", b.Html)
    End Sub
End Class
