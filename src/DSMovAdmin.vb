'Conjunto de datos tipado DSMovAdmin: la tabla MOVIMIENTOS de DSMovimientos, con la QUINCENA que llena SDAMovAdmin.
Public Class DSMovAdmin
    Inherits DSMovimientos

    Public Sub New()
        Me.Tables(0).Columns.Add("QUINCENA", GetType(System.Int32))
    End Sub
End Class
