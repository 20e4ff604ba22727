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

    <Extension> Public Sub ChooseFortnight(b As Browser, fortnight As Integer)
        b.Follow("DGPeriodo", fortnight.ToString(), "Capturar")
    End Sub

    ' Types the deposits as a user does: the box posts back when it changes.
    <Extension> Public Sub EnterDeposits(b As Browser, deposits As String)
        b.Post("__EVENTTARGET", "TxtDepositos", "TxtDepositos", deposits)
    End Sub

    <Extension> Public Sub Capture(b As Browser, fortnight As Integer, deposits As String)
        b.ChooseFortnight(fortnight)
        b.EnterDeposits(deposits)
        b.Click("ICmdGuardar")
    End Sub
End Module
