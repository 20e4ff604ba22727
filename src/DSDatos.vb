'Conjunto de datos tipado DSDatos: la tabla NOMBRES que llena SDADatos.
Public Class DSDatos
    Inherits System.Data.DataSet

    Public Sub New()
        With Me.Tables.Add("NOMBRES").Columns
            .Add("Nombre", GetType(System.String))
            .Add("Cuenta", GetType(System.Int32))
        End With
    End Sub
End Class
