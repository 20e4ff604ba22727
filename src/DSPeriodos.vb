'Conjunto de datos tipado DSPeriodos: la tabla PERIODOS que llena SDAPeriodos.
Public Class DSPeriodos
    Inherits System.Data.DataSet

    Public Sub New()
        With Me.Tables.Add("PERIODOS").Columns
            .Add("PERIODO", GetType(System.String))
            .Add("QUINCENA", GetType(System.Int32))
        End With
    End Sub
End Class
