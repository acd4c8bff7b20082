''' <summary>
''' Checks web-service tokens across sessions and the login checks. The constructor gives each test
''' a current request for the calls that need one.
''' </summary>
Public Class TokenTests
    Public Sub New()
        'la parte del anfitrión ASP.NET: la petición en curso
        System.Web.HttpContext.Current = New System.Web.HttpContext(New System.Web.HttpRequest("", "http://localhost/", ""), New System.Web.HttpResponse(Nothing))
    End Sub
    <Fact>
    Public Sub ElTokenDeUnUsuarioValidaSuSesionEnOtra()
        Dim Mensaje As String = String.Empty
        ' The token is issued from the second user's session, contract 1002, and checked from a
        ' session with no login.
        Dim Token As String = cUtilWS.CrearTokenWS(Sesion("22222222B", "luis123"), Mensaje, "Pruebas", "", "Login", "")
        Dim Otra As cComunArea = Sesion()
        Assert.True(cUtilWS.ValidarTokenWS(Otra, Token, Mensaje, "Pruebas", "", "TokenWebSeal", ""), Mensaje)
        Assert.Equal(1002, Otra.MiContratoId)
        ' The checking session takes on the token's contract and keeps the token itself as
        ' MiToken.
        Assert.Equal(Token, Otra.MiToken)
    End Sub
    <Fact>
    Public Sub SeRechazanElTokenCaducadoDeOtroTipoODesconocido()
        Dim aCom As cComunArea = Sesion()
        ' An expiry one minute in the past makes Validar's Expira < Now true, giving "Token
        ' caducado".
        Dim Caducado As String = cToken.CrearToken(aCom, "1002", cToken.TiposDeAutenticacion.TokenWebSeal, False, True, Now.AddMinutes(-1))
        Dim DeLogin As String = cToken.CrearToken(aCom, "1002", cToken.TiposDeAutenticacion.Login, False, False)
        Dim Mensaje As String = String.Empty
        Assert.False(cUtilWS.ValidarTokenWS(aCom, Caducado, Mensaje, "", "", "", ""))
        Assert.Contains("Token caducado", Mensaje)
        ' A Login token fails Validar's type check, and "inventado" is not found by Load. Both
        ' give "Token no válido".
        For Each Token As String In {DeLogin, "inventado"}
            Assert.False(cUtilWS.ValidarTokenWS(aCom, Token, Mensaje, "", "", "", ""))
            Assert.Contains("Token no válido", Mensaje)
        Next
        ' No rejected token or failed login leaves a contract on the session, so MiContratoId
        ' stays 0.
        Assert.Equal(0, aCom.MiContratoId)
    End Sub
    <Fact>
    Public Sub ElLoginRechazaLaContraseniaMalaYAlUsuarioDeshabilitado()
        Dim aCom As cComunArea = Sesion()
        Dim Mensaje As String = String.Empty
        Assert.False(New cLogin(aCom, Nothing).ValidarLogin_XDNI("11111111A", "mala", "", "", "", , , Mensaje))
        Assert.Contains("contraseña incorrectos", Mensaje)
        Assert.False(New cLogin(aCom, Nothing).ValidarLogin_XDNI("33333333C", "marta123", "", "", "", , , Mensaje))
        Assert.Contains("deshabilitado", Mensaje)
        Assert.Equal(0, aCom.MiContratoId)
    End Sub
End Class
