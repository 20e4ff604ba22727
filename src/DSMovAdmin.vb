'Conjunto de datos tipado DSMovAdmin: la tabla MOVIMIENTOS que llena SDAMovAdmin.
Public Class DSMovAdmin
    Inherits System.Data.DataSet

    Public Sub New()
        With Me.Tables.Add("MOVIMIENTOS").Columns
            .Add("PERIODO", GetType(System.String))
            .Add("IMP_INI", GetType(System.Decimal))
            .Add("RETIROS", GetType(System.Decimal))
            .Add("DEPOSITOS", GetType(System.Decimal))
            .Add("INTERES", GetType(System.Decimal))
            .Add("IMP_FIN", GetType(System.Decimal))
            .Add("QUINCENA", GetType(System.Int32))
        End With
    End Sub
End Class
