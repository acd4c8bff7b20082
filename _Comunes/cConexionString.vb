Public Class cConexionString
    Public ReadOnly Cadena As String
    Public ReadOnly Estilo As String
    Public ReadOnly TipoConex As String
    Public ReadOnly TipoBD As String

    Public Sub New(ByVal aCadena As String, ByVal aEstilo As String, ByVal aTipoConex As String, ByVal aTipoBD As String)
        Cadena = aCadena
        Estilo = aEstilo
        TipoConex = aTipoConex
        TipoBD = aTipoBD
    End Sub
    ''' <summary>Valor de un parámetro de la cadena de conexión ("Data Source", "Database"...), Nothing si no lo tiene</summary>
    Public Function GetParametro(ByVal aNombre As String) As String
        Dim B As New System.Data.Common.DbConnectionStringBuilder With {.ConnectionString = Cadena}
        Dim V As Object = Nothing
        If B.TryGetValue(aNombre, V) Then Return CStr(V)
        Return Nothing
    End Function
End Class
