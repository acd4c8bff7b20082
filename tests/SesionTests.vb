''' <summary>
''' Checks opening and closing a session, and how a missing settings key or wrong database password
''' fail.
''' </summary>
Public Class SesionTests
    <Fact>
    Public Sub AbreLaSesionYLaCierra()
        Dim aCom As cComunArea = Sesion()
        Assert.Equal("127.0.0.1", aCom.IPConexion)
        Assert.Equal(ConnectionState.Open, aCom.BaseDatos.Estado)
        ' 30 is the token lifetime that the test settings yield, since they carry no value of
        ' their own for it.
        Assert.Equal(30, aCom.EstablecerTipoValWS_MinutosToken())
        cUtilWS.Finalizar_MiCom(aCom)
        Assert.Equal(ConnectionState.Closed, aCom.BaseDatos.Estado)
    End Sub
    <Fact>
    Public Sub UnaClaveQueNoEstaOUnaContraseniaMalaNoAbren()
        Dim Mensaje As String = String.Empty
        ' Both failures return Nothing and leave the reason in Mensaje.
        Assert.Null(cUtilWS.Inicializar_MiCom(Mensaje, "Otra", Configuracion()))
        Assert.Contains("-Otra StringConexion Not Found", Mensaje)
        Assert.Null(cUtilWS.Inicializar_MiCom(Mensaje, Nothing, Configuracion("Data Source=127.0.0.1;Database=utilws;User Id=utilws;Password=mala")))
        Assert.Contains("Exception conecting DataBase", Mensaje)
    End Sub
End Class
