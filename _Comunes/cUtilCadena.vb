Public Class cUtilCadena
    ''' <summary>Verdadero si el valor es Nothing, DBNull o una cadena vacía o en blanco</summary>
    Public Shared Function IsNull(ByVal Valor As Object) As Boolean
        Return Valor Is Nothing OrElse IsDBNull(Valor) OrElse Valor.ToString.Trim.Length = 0
    End Function
    Public Shared Function IsNotNull(ByVal Valor As Object) As Boolean
        Return Not IsNull(Valor)
    End Function
End Class
