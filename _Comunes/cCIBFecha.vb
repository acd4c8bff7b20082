''' <summary>Fecha que se entrega al crear un proceso y que se guarda con él</summary>
Public Class cCIBFecha
    Public ReadOnly Fecha As Date

    Public Sub New(ByVal aFecha As Date)
        Fecha = aFecha
    End Sub
End Class
