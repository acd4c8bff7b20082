''' <summary>
''' Checks participants, delegation, answers and the searches on one agenda. xUnit builds a new
''' instance per test, so each Fact gets its own logged-in session and a freshly created process for
''' contract 1001.
''' </summary>
Public Class ParticipantesTests
    Private ReadOnly aCom As cComunArea = Sesion("11111111A", "ana123")
    Private Mensaje As String = String.Empty
    ''' <summary>
    ''' Mensaje is passed by reference from the field initializer above, so a failed creation would
    ''' surface as an exception on .Agenda.
    ''' </summary>
    Private ReadOnly Id As String = cUtilWS.pCrearProceso(aCom, "1", New cCIBFecha(Now), "Portátil nuevo", "1001", "1", "1", True, True, Mensaje).Agenda.IdAgenda

    Private Function Ids(ByVal L As List(Of cAgendaInfo)) As IEnumerable(Of String)
        Return From A In L Select CStr(A.IdAgenda)
    End Function
    <Fact>
    Public Sub UnParticipanteNotificadoEncuentraElProcesoUnaSolaVez()
        Assert.True(cUtilWS.pNuevoParticipanteNotificado(aCom, Id, "1002", eModoAgenda.NotificacionSinComentarios, 2, Mensaje), Mensaje)
        ' Adding 1002 a second time in another mode is still accepted. It leaves two participants,
        ' the creator and 1002, so the repeat adds no entry.
        Assert.True(cUtilWS.pNuevoParticipanteNotificado(aCom, Id, "1002", eModoAgenda.NotificacioConComentarios, 2, Mensaje), Mensaje)
        Assert.Equal(2, cUtilWS.pGetAgenda(aCom, Id, Mensaje).Participantes.Count)
        Assert.Contains(Id, Ids(cUtilWS.pBuscarProcesosPendientesComoNotificado(aCom, "1002", "1", "1", Mensaje)))
        ' As a notified participant, 1002 finds the process among its notifications but not among
        ' the processes awaiting its action.
        Assert.DoesNotContain(Id, Ids(cUtilWS.pBuscarProcesosPendientesDeUnaAccionDelUsuario(aCom, "1002", "", "", Mensaje)))
        ' Going straight to AddParticipante with an existing participant returns Nothing with "Ya
        ' es participante", unlike the repeat accepted above.
        Assert.Null(cUtilWS.pGetAgenda(aCom, Id, Mensaje).AddParticipante(New cEmpleado(aCom) With {.IDContrato = 1002}, eModoAgenda.Delegado, Mensaje))
        Assert.Contains("Ya es participante", Mensaje)
        Assert.False(cUtilWS.pNuevoParticipanteNotificado(aCom, Id, "4040", eModoAgenda.Delegado, 2, Mensaje))
        Assert.Contains("No existe", Mensaje)
        ' A call from another user's session is expected to leave contract 1001 marked as having
        ' seen the agenda.
        Assert.True(cUtilWS.pNuevoParticipanteNotificado(Sesion("22222222B", "luis123"), Id, "1003", eModoAgenda.NotificacionSinComentarios, 3, Mensaje), Mensaje)
        Assert.True(cUtilWS.pGetAgenda(aCom, Id, Mensaje).Participantes("1001").Visto)
    End Sub
    <Fact>
    Public Sub ElDelegadoTomaElControlYQuienDelegaLoPierde()
        Dim Luis As cComunArea = Sesion("22222222B", "luis123")
        ' A user without control of the process cannot delegate. The message is the one for a
        ' missing or disabled contract.
        Assert.False(cUtilWS.pNuevoDelegado(Luis, Id, "1002", 1, Mensaje))
        Assert.Contains("no se encuentra o está deshabilitado", Mensaje)
        Assert.True(cUtilWS.pNuevoDelegado(aCom, Id, "1002", 1, Mensaje), Mensaje)
        Assert.Equal({"1002"}, cUtilWS.pGetProcess(aCom, Id, Mensaje).ContratosFaseActual)
        ' After delegation, 1002 alone holds the current phase and finds the process among its
        ' pending actions. The former controller 1001 can no longer delegate back.
        Assert.Contains(Id, Ids(cUtilWS.pBuscarProcesosPendientesDeUnaAccionDelUsuario(aCom, "1002", "1", "", Mensaje)))
        Assert.False(cUtilWS.pNuevoDelegado(aCom, Id, "1001", 1, Mensaje))
    End Sub
    <Fact>
    Public Sub UnaRespuestaSustituyeALaAnterior()
        Assert.True(cUtilWS.pNuevaRespuesta(aCom, Id, "Pendiente", 2, Mensaje))
        ' The later answer replaces the earlier one instead of adding to it.
        Assert.True(cUtilWS.pNuevaRespuesta(aCom, Id, "Aceptada", 1, Mensaje))
        Assert.Equal("Aceptada", cUtilWS.pGetAgenda(aCom, Id, Mensaje).Respuesta)
        Assert.True(cUtilWS.pNuevaRespuesta(Sesion("22222222B", "luis123"), Id, "Vista", 3, Mensaje))
        Assert.True(cUtilWS.pGetAgenda(aCom, Id, Mensaje).Participantes("1001").Visto)
    End Sub
    <Fact>
    Public Sub ElBuscadorDeProcesosFiltraPorCadaCriterio()
        Dim Hoy As String = Now.ToString("yyyy-MM-dd")
        ' Every date bound set to today still includes a process created today. The text
        ' "portatil" is expected to match "Portátil" without the accent.
        Assert.Contains(Id, Ids(cUtilWS.pBuscarProcesos(aCom, "1001", "1", "1", "portatil", "1001", True, False, 0, Hoy, Hoy, Hoy, Hoy, Hoy, Hoy, "", "", Mensaje)))
        Assert.DoesNotContain(Id, Ids(cUtilWS.pBuscarProcesos(aCom, "", "", "", "Portátil", "", Nothing, True, 0, "", "", "", "", "", "", "", "", Mensaje)))
        Assert.DoesNotContain(Id, Ids(cUtilWS.pBuscarProcesos(aCom, "", "", "2", "", "", Nothing, Nothing, 0, "", "", "", "", "", "", "", "", Mensaje)))
        ' A bound of yesterday in that date position excludes a process created today.
        Assert.DoesNotContain(Id, Ids(cUtilWS.pBuscarProcesos(aCom, "", "", "", "", "", Nothing, Nothing, 0, "", Now.AddDays(-1).ToString("yyyy-MM-dd"), "", "", "", "", "", "", Mensaje)))
    End Sub
    <Fact>
    Public Sub ElBuscadorDeUsuariosEncuentraPorParteDelNombreSinAcentos()
        Assert.Equal({"Luis Pérez Sánchez"}, From E As cEmpleado In cUtilWS.pBuscarUsuarios(aCom, "", "", "", "perez", "1", "20", True, Mensaje) Select E.Nombre)
        ' The last argument selects enabled users (True), disabled ones (False) or all of them
        ' (Nothing). The expected counts mean three users in total, with one disabled.
        Assert.Equal(0, cUtilWS.pBuscarUsuarios(aCom, "", "", "", "perez", "", "", False, Mensaje).Count)
        Assert.Equal({"marta"}, From E As cEmpleado In cUtilWS.pBuscarUsuarios(aCom, "", "", "", "", "", "", False, Mensaje) Select E.UserAlias)
        Assert.Equal(3, cUtilWS.pBuscarUsuarios(aCom, "", "", "", "", "", "", Nothing, Mensaje).Count)
    End Sub
End Class
