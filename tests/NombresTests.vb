Imports Xunit

' The jobs of the administrators' page, Nombres.aspx, run as a user runs them.
<Collection("Sitio")>
Public Class NombresTests
    ''' <summary>
    ''' Each test gets a new Browser and session, but the Sitio collection shares one database, so
    ''' savers from earlier tests remain and each test uses its own names.
    ''' </summary>
    Private ReadOnly b As New Browser()

    Public Sub New()
        b.Open("Nombres.aspx")
    End Sub

    <Fact>
    Public Sub ListsSaversByAccountAndPages()
        ' Eleven savers make sure the list needs at least two pages of ten rows.
        For i = 1 To 11
            b.AddSaver("PAGINA " & i.ToString("00"))
        Next
        b.Open("Nombres.aspx")
        ' Column 2 holds the account numbers; the first page shows ten of them in ascending order.
        Dim first = b.Cells("DG1", 2).Select(AddressOf Integer.Parse).ToList()
        Assert.Equal(10, first.Count)
        Assert.Equal(first.OrderBy(Function(c) c), first)
        ' The pager row is found by its "&lt;" cell, the encoded "<", and its "&gt;" link goes to
        ' the next page.
        b.Follow("DG1", "&lt;", "&gt;")
        Assert.True(Integer.Parse(b.Cells("DG1", 2)(0)) > first.Last)

        ' The eleven PAGINA savers split into ten on the first page and PAGINA 11 alone on the
        ' next.
        b.Click("ICmdBuscar", "TxtNombreBus", "PAGINA")
        Assert.Equal(10, b.Cells("DG1", 1).Count)
        b.Follow("DG1", "&lt;", "&gt;")
        Assert.Equal({"PAGINA 11"}, b.Cells("DG1", 1))
    End Sub

    <Fact>
    Public Sub SearchesByPartOfTheName()
        b.AddSaver("ZOILA BUSQUEDA")
        ' Lower-case "busq" still finds "ZOILA BUSQUEDA".
        b.Click("ICmdBuscar", "TxtNombreBus", "busq")
        Assert.Equal({"ZOILA BUSQUEDA"}, b.Cells("DG1", 1))

        b.Click("ICmdBuscar", "TxtNombreBus", "NADIE SE LLAMA ASI")
        Assert.Equal("NO EXISTEN COINCIDENCIAS", b.Text("LblNota"))

        ' An empty search lists savers again and resets TxtPagina to "N".
        b.Click("ICmdBuscar", "TxtNombreBus", "")
        Assert.NotEmpty(b.Cells("DG1", 1))
        Assert.Equal("N", b.Value("TxtPagina"))
    End Sub

    <Fact>
    Public Sub AddsANewSaverWithTheNextAccount()
        Dim taken = b.AddSaver("ANA NUEVA")
        b.Click("ICmdNuevo")
        ' The panel offers the account after the one just taken, e.g. 6 after 5.
        Assert.Equal(CStr(CInt(taken) + 1), b.Value("TxtCuenta"))

        ' A blank name, a non-numeric account and an empty NIP are each named in the note.
        b.Click("ICmdGNombres", "TxtNombre", " ", "TxtCuenta", "X", "TxtNIP", "")
        Assert.Equal("DATOS FALTANTES DEL NUEVO AHORRADOR...<p>NOMBRE</p><p>NÚMERO DE CUENTA</p><p>NIP</p>", b.Text("LblNota"))
        b.Click("ICmdGNombres", "TxtNombre", "BETO NUEVO", "TxtCuenta", taken, "TxtNIP", "1")
        Assert.Equal("NÚMERO DE CUENTA YA ASIGNADO", b.Text("LblNota"))

        b.Click("ICmdGNombres", "TxtNombre", "BETO NUEVO", "TxtCuenta", CStr(CInt(taken) + 1), "TxtNIP", "1")
        Assert.Equal("REGISTRO DE AHORRADOR GUARDADO", b.Text("LblNota"))
        b.Click("ICmdBuscar", "TxtNombreBus", "BETO NUEVO")
        Assert.Equal({CStr(CInt(taken) + 1)}, b.Cells("DG1", 2))
    End Sub

    <Fact>
    Public Sub SelectingASaverShowsMovementsAndTheFortnightsLeft()
        b.AddSaver("CARLA SELECCION")
        b.SelectSaver("CARLA SELECCION")
        Assert.Equal("CARLA SELECCION", b.Text("LblNombre"))
        Assert.Equal("NO EXISTE NINGUN MOVIMIENTO DE ESTA CUENTA", b.Text("LblNota2"))
        ' A saver without movements is offered all 24 fortnights, listed in column 2.
        Assert.Equal(Enumerable.Range(1, 24).Select(Function(q) q.ToString()), b.Cells("DGPeriodo", 2))

        b.Capture(7, "10")
        b.Capture(9, "10")
        b.Open("Nombres.aspx")
        b.SelectSaver("CARLA SELECCION")
        Assert.Equal({"7", "9"}, b.Cells("DGMovimientos", 0))
        ' After 7 and 9 are captured, only 10 to 24 (15 fortnights) are offered, so 8 is no longer
        ' offered either.
        Assert.Equal(Enumerable.Range(10, 15).Select(Function(q) q.ToString()), b.Cells("DGPeriodo", 2))
    End Sub

    <Fact>
    Public Sub ChoosingAFortnightOpensWithThePreviousFinalBalance()
        b.AddSaver("DORA QUINCENA")
        b.SelectSaver("DORA QUINCENA")
        b.ChooseFortnight(4)
        Assert.Equal("$0.00", b.Value("TxtSalIni"))
        b.Capture(4, "1000")
        b.ChooseFortnight(5)
        Assert.Equal("1A MARZO", b.Text("LblPeriodoTit"))
        ' Fortnight 5 opens with the $1,000.00 that fortnight 4 ended with.
        Assert.Equal("$1,000.00", b.Value("TxtSalIni"))
    End Sub

    <Fact>
    Public Sub DepositsComputeInterestAndFinalBalance()
        b.AddSaver("ELSA INTERES")
        b.SelectSaver("ELSA INTERES")
        b.Capture(2, "1000")
        b.ChooseFortnight(3)
        b.EnterDeposits("0")
        Assert.Equal("$2.29", b.Value("TxtInteres"))
        ' Fortnight 3 is only computed, not saved: the $1,000.00 carried in plus $2.29 of interest
        ' gives $1,002.29.
        Assert.Equal("$1,002.29", b.Value("TxtSalFin"))

        b.Capture(4, "1000")
        b.ChooseFortnight(5)
        b.EnterDeposits("100")
        Assert.Equal("$2.53", b.Value("TxtInteres"))
        ' Here $1,100.00 before interest plus $2.53 gives $1,102.53.
        Assert.Equal("$1,102.53", b.Value("TxtSalFin"))

        b.EnterDeposits("cien")
        Assert.Equal("DATOS DALTANTES...<P>DEPOSITO</P>", b.Text("LblNota2"))
    End Sub

    <Fact>
    Public Sub SavesAMovement()
        b.AddSaver("FELIPE GUARDA")
        b.SelectSaver("FELIPE GUARDA")
        b.ChooseFortnight(6)
        ' A non-numeric withdrawal is refused with a note instead of being saved.
        b.Click("ICmdGuardar", "TxtRetiros", "diez")
        Assert.Equal("DATOS INVALIDOS EN...<p>RETIROS</p>", b.Text("LblNota2"))

        b.Capture(6, "250")
        Assert.Equal("", b.Text("LblError"))
        Assert.Equal({"6"}, b.Cells("DGMovimientos", 0))
        Assert.Equal({"2A MARZO"}, b.Cells("DGMovimientos", 1))
        Assert.Equal({"$250.00"}, b.Cells("DGMovimientos", 6))
        ' Once fortnight 6 is saved, the first fortnight still offered is 7.
        Assert.Equal("7", b.Cells("DGPeriodo", 2)(0))
    End Sub

    <Fact>
    Public Sub DeletesAMovement()
        b.AddSaver("GLORIA BORRA")
        b.SelectSaver("GLORIA BORRA")
        b.Capture(1, "100")
        b.Capture(2, "100")
        ' Keeps the page as it was before the delete so it can be posted once more below.
        Dim shown = b.Html
        b.Follow("DGMovimientos", "2", "Eliminar")
        Assert.Equal({"1"}, b.Cells("DGMovimientos", 0))
        Assert.Equal("2", b.Cells("DGPeriodo", 2)(0))
        b.Html = shown ' the same delete once more, as a second click on the page already shown
        ' Posting the stale page asks for the same delete again; the list stays at the single row
        ' 1.
        b.Follow("DGMovimientos", "2", "Eliminar")
        Assert.Equal({"1"}, b.Cells("DGMovimientos", 0))

        b.Follow("DGMovimientos", "1", "Eliminar")
        Assert.Equal("", b.Text("LblError"))
        Assert.Equal("NO EXISTE NINGUN MOVIMIENTO DE ESTA CUENTA", b.Text("LblNota2"))
        ' With no movements left, all 24 fortnights are offered again.
        Assert.Equal(24, b.Cells("DGPeriodo", 2).Count)
        b.Open("Nombres.aspx")
        b.SelectSaver("GLORIA BORRA")
        Assert.Empty(b.Cells("DGMovimientos", 0))
    End Sub

    <Fact>
    Public Sub ChangesNameAndNIP()
        b.AddSaver("HUGO NIP", "1111")
        b.SelectSaver("HUGO NIP")
        ' Opens the name and NIP panel, filled with the saver's current values.
        b.Post("CmdCambiarNIP", "Cambiar nombre y NIP")
        Assert.Equal("HUGO NIP", b.Value("TxtNombreNIP"))
        Assert.Equal("1111", b.Value("TxtNewNIP"))

        b.Click("ICmdGNIP", "TxtNombreNIP", "")
        Assert.Equal("INGRESE EL NOMBRE DEL AHORRADOR", b.Text("LblNota"))
        b.Click("ICmdGNIP", "TxtNombreNIP", "HUGO NIP", "TxtNewNIP", "")
        Assert.Equal("INGRESE EL NUEVO NIP", b.Text("LblNota"))

        b.Click("ICmdGNIP", "TxtNombreNIP", "HUGO NIP CAMBIADO", "TxtNewNIP", "2222")
        Assert.Equal("", b.Text("LblError"))
        Assert.Equal("NIP ACTUALIZADO", b.Text("LblNota"))
        b.Post("CmdCambiarNIP", "Cambiar nombre y NIP")
        Assert.Equal("HUGO NIP CAMBIADO", b.Value("TxtNombreNIP"))
        Assert.Equal("2222", b.Value("TxtNewNIP"))
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        b.Click("ICmdSalir")
        ' Salir answers with a script that closes the window.
        Assert.Contains("window.close();", b.Html)
    End Sub
End Class
