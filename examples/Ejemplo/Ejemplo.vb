''' <summary>
''' Runs the service calls end to end from a console. It opens a session from the application
''' settings and logs a user in by DNI. It then issues a web-service token and checks it in a second
''' session, saves a Gasto form with an attached file, and creates and advances a process. Finally
''' it adds a notified participant and a delegate and searches users. Only a failed session or login
''' stops the run; every other call reports trouble through the shared Mensaje string.
''' </summary>
Module Ejemplo
    Sub Main()
        Dim Mensaje As String = String.Empty
        Dim Settings As Specialized.NameValueCollection = ConfigurationManager.AppSettings
        Dim aCom As cComunArea = cUtilWS.Inicializar_MiCom(Mensaje, Nothing, Settings)
        If aCom Is Nothing Then
            Console.WriteLine(Mensaje)
            Return
        End If
        Console.WriteLine("Sesión abierta en " & aCom.IPConexion & ", temporales en " & aCom.GetPhysycalTmpPath)

        'la parte del anfitrión ASP.NET: la petición en curso
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(Nothing))
        ' The login is handed the request of the HttpContext built just above. On failure, Mensaje
        ' holds the reason.
        If Not New cLogin(aCom, HttpContext.Current.Request).ValidarLogin_XDNI("11111111A", "ana123", "Ejemplo", "", "Main", , , Mensaje) Then
            Console.WriteLine(Mensaje)
            Return
        End If
        Dim Token As String = cUtilWS.CrearTokenWS(aCom, Mensaje, "Ejemplo", "Main", "Login", "")
        Dim aCom2 As cComunArea = cUtilWS.Inicializar_MiCom(Mensaje, Nothing, Settings)
        ' The token is checked in a separate session, aCom2, which is closed on its own. The tests
        ' expect the printed MiContratoId to be the contract the token was issued for.
        Console.WriteLine("Token validado en otra sesión: " & cUtilWS.ValidarTokenWS(aCom2, Token, Mensaje, "Ejemplo", "Main", "TokenWebSeal", "") & ", contrato " & aCom2.MiContratoId)
        cUtilWS.Finalizar_MiCom(aCom2)

        ' An empty id saves a new Gasto and returns its id. The tests expect total to be importe ×
        ' cantidad, so 12.5 × 2 should print 25.
        Dim Id As String = cUtilWS.pSetFormulario(aCom, "Gasto", "", "0", Valores("concepto", "Taxi", "importe", "12.5", "cantidad", "2"), Mensaje)
        Console.WriteLine("Gasto " & Id & ": total " & cUtilWS.pGetFormulario(aCom, "Gasto", Id, "0", Mensaje).DatosFormulario("total").ToString)
        cUtilWS.pSetFile_FromForm(aCom, "Gasto", Id, "0", "justificante", "ticket.txt", Text.Encoding.UTF8.GetBytes("Taxi: 25"), Mensaje)
        Dim Nombre As String = Nothing
        ' Nombre is filled by reference with the stored file name.
        Dim Contenido() As Byte = cUtilWS.pGetFile_FromForm(aCom, "Gasto", Id, "0", "justificante", Nombre, Mensaje)
        Console.WriteLine("Archivo " & Nombre & ": " & Text.Encoding.UTF8.GetString(Contenido))

        ' The new process's agenda id is the handle that every later process call takes.
        Dim IdP As String = cUtilWS.pCrearProceso(aCom, "1", New cCIBFecha(Now), "Vacaciones de agosto", aCom.MiContratoId, "1", "1", True, True, Mensaje).Agenda.IdAgenda
        For Each Fase As cCatalogProcesoFase In cUtilWS.pBifurcacionesVisibles(aCom, IdP, Mensaje)
            Console.WriteLine("Proceso " & IdP & ": bifurcación a " & Fase.Nombre)
        Next
        Dim Nueva As cCatalogProcesoFase = cUtilWS.pAvanzarProceso(aCom, IdP, "2", "", True, True, False, True, True, Valores("motivo", "Descanso"), Mensaje)
        Console.WriteLine("Proceso " & IdP & " en la fase " & Nueva.Nombre)

        cUtilWS.pNuevoParticipanteNotificado(aCom, IdP, "1002", eModoAgenda.NotificacionSinComentarios, 2, Mensaje)
        Console.WriteLine("Procesos de 1002 como notificado: " & cUtilWS.pBuscarProcesosPendientesComoNotificado(aCom, "1002", "", "", Mensaje).Count)
        ' Delegating to contract 1002 hands it control, so ContratosFaseActual then lists only
        ' 1002.
        cUtilWS.pNuevoDelegado(aCom, IdP, "1002", 1, Mensaje)
        Console.WriteLine("Control tras delegar: " & String.Join(",", cUtilWS.pGetProcess(aCom, IdP, Mensaje).ContratosFaseActual))
        Console.WriteLine("Usuario 'perez': " & cUtilWS.pBuscarUsuarios(aCom, "", "", "", "perez", "", "", True, Mensaje)(1).Nombre)
        cUtilWS.Finalizar_MiCom(aCom)
    End Sub
    ''' <summary>Los valores como los entrega el deserializador JSON del servicio: objetos {name, value}</summary>
    Function Valores(ByVal ParamArray NombresYValores() As String) As IList(Of Object)
        Dim L As New List(Of Object)
        ' Builds one {name, value} dictionary per pair of arguments. An odd argument count throws
        ' on the last, unpaired name.
        For i As Integer = 0 To NombresYValores.Length - 1 Step 2
            L.Add(New Dictionary(Of String, Object) From {{"name", NombresYValores(i)}, {"value", NombresYValores(i + 1)}})
        Next
        Return L
    End Function
End Module
