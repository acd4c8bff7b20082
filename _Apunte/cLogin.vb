''' <summary>Autenticación de un usuario en la sesión del área común</summary>
Public Class cLogin
    Inherits cClaseBase
    Public Ultimo_Login As String

    Public Sub New(ByVal aComunArea As cComunArea, ByVal aRequest As System.Web.HttpRequest)
        MyBase.New(aComunArea)
    End Sub
    ''' <summary>
    ''' Acepta al empleado habilitado de ese DNI y contraseña: la sesión pasa a ser la suya.
    ''' Desde, Adicional, Lugar, aIP, aNavegador y TipoAutenticacion describen el acceso para un registro de accesos, que este back end no guarda.
    ''' </summary>
    Public Function ValidarLogin_XDNI(ByVal aDNI As String, ByVal aPassword As String, ByVal Desde As String, ByVal Adicional As String, ByVal Lugar As String _
                                      , Optional ByVal aIP As String = Nothing, Optional ByVal aNavegador As String = Nothing _
                                      , Optional ByRef Mensaje As String = Nothing, Optional ByVal TipoAutenticacion As String = Nothing) As Boolean
        Dim C As Collection = If(cUtilCadena.IsNull(aDNI), New Collection _
                                 , cEmpleado.EmpleadosXVariosCriteriosDeBusqueda(aCom, aDNI, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing))
        If C.Count = 0 OrElse C(1).Password <> aPassword Then
            Mensaje = aCom.GetWord("¬Usuario o contraseña incorrectos")
            Return False
        End If
        Dim E As cEmpleado = C(1)
        If Not E.Habilitado Then
            Mensaje = aCom.GetWord("¬El usuario está deshabilitado")
            Return False
        End If
        aCom.BuscarDatosGenerales_ConIdContrato(E.IDContrato)
        aCom.LoginID = E.UserAlias
        Ultimo_Login = E.UserAlias
        Return True
    End Function
End Class
