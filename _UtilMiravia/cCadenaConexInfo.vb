''' <summary>La cadena de conexión leída de la configuración y lo que describe su conexión</summary>
Public Class cCadenaConexInfo
    Public cadenaconex As String
    Public estilo As String
    Public tipoConex As String
    Public tipoBD_ As String
End Class
