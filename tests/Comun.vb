''' <summary>Lo que comparten las pruebas: una sesión sobre la base de datos que carga db/cargar.sh, como la abre un servicio web</summary>
Module Comun
    Public Function Configuracion(Optional ByVal Cadena As String = "Data Source=127.0.0.1;Database=utilws;User Id=utilws;Password=utilws") As Specialized.NameValueCollection
        Return New Specialized.NameValueCollection From {{"StringConexion", Cadena}, {"RutaFicherosTemporales", "/tmp/utilws"}}
    End Function
    ''' <summary>Una sesión nueva; con DNI y contraseña, con ese usuario conectado</summary>
    Public Function Sesion(Optional ByVal DNI As String = Nothing, Optional ByVal Password As String = Nothing) As cComunArea
        Dim Mensaje As String = String.Empty
        Dim aCom As cComunArea = cUtilWS.Inicializar_MiCom(Mensaje, Nothing, Configuracion())
        Assert.True(aCom IsNot Nothing, Mensaje)
        If DNI IsNot Nothing Then Assert.True(New cLogin(aCom, Nothing).ValidarLogin_XDNI(DNI, Password, "Pruebas", "", "", , , Mensaje), Mensaje)
        Return aCom
    End Function
    ''' <summary>Los valores como los entrega el deserializador JSON del servicio: objetos {name, value}</summary>
    Public Function Valores(ByVal ParamArray NombresYValores() As String) As IList(Of Object)
        Dim L As New List(Of Object)
        For i As Integer = 0 To NombresYValores.Length - 1 Step 2
            L.Add(New Dictionary(Of String, Object) From {{"name", NombresYValores(i)}, {"value", NombresYValores(i + 1)}})
        Next
        Return L
    End Function
End Module
