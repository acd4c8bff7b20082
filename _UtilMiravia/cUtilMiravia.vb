Public Class cUtilMiravia
    ''' <summary>
    ''' Lee de la configuración de la aplicación la cadena de conexión guardada bajo la clave aKey ("StringConexion" si es Nothing),
    ''' precedida de aKeyRoot y un guion si se indica. La clave con el sufijo ".TipoBD" indica el tipo de base de datos (MariaDB si falta).
    ''' La configuración guarda la cadena en claro.
    ''' </summary>
    ''' <returns>siempre un objeto; su cadenaconex es Nothing si la clave no está</returns>
    Public Shared Function ConexionInicialALaBaseDeDatos_plusInfo(ByVal aAppSettings As System.Collections.Specialized.NameValueCollection _
                                                                 , ByVal aKey As String _
                                                                 , ByVal aKeyRoot As String _
                                                                 , ByVal OmitCryp As Boolean _
                                                                 , ByRef Mensaje As String) As cCadenaConexInfo
        Dim Clave As String = If(aKey, "StringConexion")
        If cUtilCadena.IsNotNull(aKeyRoot) Then Clave = aKeyRoot & "-" & Clave
        Return New cCadenaConexInfo With {.cadenaconex = aAppSettings(Clave), .tipoBD_ = If(aAppSettings(Clave & ".TipoBD"), "MariaDB")}
    End Function
End Class
