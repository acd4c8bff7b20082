''' <summary>
''' Checks how a process is created, inspected and advanced from phase to phase. Each test makes a
''' new process for contract 1001 with the session opened for the field. The five flags of
''' pAvanzarProceso are varied to show which check each one turns on.
''' </summary>
Public Class ProcesoTests
    Private ReadOnly aCom As cComunArea = Sesion("11111111A", "ana123")
    Private Mensaje As String = String.Empty

    Private Function NuevoProceso() As String
        Return cUtilWS.pCrearProceso(aCom, "1", New cCIBFecha(Now), "Vacaciones", "1001", "1", "1", True, True, Mensaje).Agenda.IdAgenda
    End Function
    <Fact>
    Public Sub UnProcesoCreadoAvanzaPorSusBifurcacionesHastaElFinal()
        Dim Id As String = NuevoProceso()
        Assert.Equal(eCatalogAgenda.Proceso, cUtilWS.pGetAgenda(aCom, Id, Mensaje).Tipo)
        Assert.Equal({"1001"}, cUtilWS.pGetProcess(aCom, Id, Mensaje).ContratosFaseActual)
        ' From phase 1 the only visible branch is "Aprobación" (phase 2). From there the branches
        ' are "Aprobada" and "Rechazada", and phase 3 is final.
        Assert.Equal({"Aprobación"}, From F As cCatalogProcesoFase In cUtilWS.pBifurcacionesVisibles(aCom, Id, Mensaje) Select F.Nombre)
        Assert.Equal("Aprobación", cUtilWS.pAvanzarProceso(aCom, Id, "2", "", True, True, False, True, True, Valores("motivo", "Boda"), Mensaje).Nombre)
        Assert.Equal("Boda", cUtilWS.pProceso_FormularioActual(aCom, Id, Mensaje).DatosFormulario("motivo").ToString)
        Assert.Equal({"Aprobada", "Rechazada"}, From F As cCatalogProcesoFase In cUtilWS.pBifurcacionesVisibles(aCom, Id, Mensaje) Select F.Nombre)
        Assert.True(cUtilWS.pAvanzarProceso(aCom, Id, "3", "Sí", True, True, True, True, True, Nothing, Mensaje).EsFinal)
        Assert.Equal("Sí", cUtilWS.pGetAgenda(aCom, Id, Mensaje).Respuesta)
        ' Searching with 3 as the last argument should list this finished process once, with
        ' FechaFin set.
        Assert.Single(cProceso.BuscadorDeProcesos(aCom, "1001", "", "", "", "", True, True, 3).Where(Function(P) P.IdAgenda = Id AndAlso P.FechaFin.HasValue))
    End Sub
    <Fact>
    Public Sub AvanzarExigeControlBifurcacionDeLaFaseYObligatorios()
        Dim Id As String = NuevoProceso()
        Dim Otro As cComunArea = Sesion("22222222B", "luis123")
        ' A session that does not control the process sees no branches, and its advance is
        ' refused.
        Assert.Null(cUtilWS.pBifurcacionesVisibles(Otro, Id, Mensaje))
        Assert.Contains("no tiene el control del proceso", Mensaje)
        Assert.Null(cUtilWS.pAvanzarProceso(Otro, Id, "2", "", False, False, False, True, True, Nothing, Mensaje))
        Assert.Contains("no tiene el control del proceso", Mensaje)
        ' Phase 3 is not a branch out of phase 1, so the move is refused.
        Assert.Null(cUtilWS.pAvanzarProceso(aCom, Id, "3", "", False, True, False, True, True, Nothing, Mensaje))
        Assert.Contains("no parte de la fase actual", Mensaje)
        ' With the first flag on and no values, the required-field check fails. With the third
        ' flag on and an empty answer, the missing answer is reported.
        Assert.Null(cUtilWS.pAvanzarProceso(aCom, Id, "2", "", True, False, False, True, True, Nothing, Mensaje))
        Assert.Contains("Campo obligatorio", Mensaje)
        Assert.Null(cUtilWS.pAvanzarProceso(aCom, Id, "2", "", False, False, True, True, True, Nothing, Mensaje))
        Assert.Contains("Falta la respuesta", Mensaje)
    End Sub
    <Fact>
    Public Sub SinEjecutarAccionSeGuardaElFormularioYNoCambiaDeFase()
        Dim Id As String = NuevoProceso()
        ' With the fourth flag off, the form is saved but the phase stays 1, and the form stays
        ' editable.
        Assert.Equal(1, cUtilWS.pAvanzarProceso(aCom, Id, "2", "", True, True, False, False, True, Valores("motivo", "Mudanza"), Mensaje).IdFase)
        Assert.Equal(1, cUtilWS.pGetAgenda(aCom, Id, Mensaje).IdFase)
        Dim F As cCatalogFormulario = cUtilWS.pProceso_FormularioActual(aCom, Id, Mensaje)
        Assert.Equal("Mudanza", F.DatosFormulario("motivo").ToString)
        Assert.False(F.Formulario_Renderizado_En_Solo_Lectura)
    End Sub
    <Fact>
    Public Sub UnIdNoNumericoODesconocidoNoEsValido()
        Assert.Null(cUtilWS.pCrearProceso(aCom, "x", New cCIBFecha(Now), "", "1001", "1", "1", True, True, Mensaje))
        Assert.Contains("Parámetros no válidos", Mensaje)
        ' A non-numeric id is refused as invalid parameters. A numeric id with no record gives "No
        ' existe".
        Assert.Null(cUtilWS.pGetProcess(aCom, "abc", Mensaje))
        Assert.Contains("Parámetros no válidos", Mensaje)
        Assert.Null(cUtilWS.pGetAgenda(aCom, "999999", Mensaje))
        Assert.Contains("No existe", Mensaje)
    End Sub
End Class
