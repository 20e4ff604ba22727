'Conjunto de datos tipado DSBusqueda: la tabla NOMBRES que llena SDABusqueda.
Public Class DSBusqueda
    Inherits System.Data.DataSet

    Public Sub New()
        With Me.Tables.Add("NOMBRES").Columns
            .Add("Cuenta", GetType(System.Int32))
            .Add("Nombre", GetType(System.String))
        End With
    End Sub
End Class
