'Conjunto de datos tipado DSMovimientos: la tabla MOVIMIENTOS que llena SDAMovimientos.
Public Class DSMovimientos
    Inherits System.Data.DataSet

    Public Sub New()
        With Me.Tables.Add("MOVIMIENTOS").Columns
            .Add("PERIODO", GetType(System.String))
            .Add("IMP_INI", GetType(System.Decimal))
            .Add("RETIROS", GetType(System.Decimal))
            .Add("DEPOSITOS", GetType(System.Decimal))
            .Add("INTERES", GetType(System.Decimal))
            .Add("IMP_FIN", GetType(System.Decimal))
        End With
    End Sub
End Class
