Imports System.Runtime.CompilerServices

' The steps of Nombres.aspx that several tests take, as a user takes them.
Public Module AdminPage
    ' New saver (Nuevo, then Guardar); returns the account that the panel offered.
    <Extension> Public Function AddSaver(b As Browser, name As String, Optional nip As String = "1234") As String
        b.Click("ICmdNuevo")
        Dim account = b.Value("TxtCuenta")
        If account = "" Then account = "1" ' the page offers none while there is no saver
        b.Click("ICmdGNombres", "TxtNombre", name, "TxtCuenta", account, "TxtNIP", nip)
        Return account
    End Function

    <Extension> Public Sub SelectSaver(b As Browser, name As String)
        b.Click("ICmdBuscar", "TxtNombreBus", name)
        b.Follow("DG1", name, "Seleccionar")
    End Sub

    ' Chooses the fortnight, enters the deposits as a user does (the box posts back) and saves.
    <Extension> Public Sub Capture(b As Browser, fortnight As Integer, deposits As String)
        b.Follow("DGPeriodo", fortnight.ToString(), "Capturar")
        b.Post("__EVENTTARGET", "TxtDepositos", "TxtDepositos", deposits)
        b.Click("ICmdGuardar")
    End Sub
End Module
