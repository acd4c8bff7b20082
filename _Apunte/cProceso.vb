''' <summary>Un proceso: una agenda de tipo Proceso que avanza por las fases de su tipo de proceso</summary>
Public Class cProceso
    Inherits cClaseBase
    Public ReadOnly Agenda As cAgenda
    Private mFase As cCatalogProcesoFase

    Public Sub New(ByVal aComunArea As cComunArea, ByVal aAgenda As cAgenda)
        MyBase.New(aComunArea)
        Agenda = aAgenda
    End Sub
    ''' <summary>
    ''' Crea un proceso del tipo aIdProyecto, en la fase aIdFase, con su creador como participante responsable.
    ''' MarcarComoVisto: el creador lo tiene por visto. ExecuteRol: el creador ejerce el rol de la fase inicial y toma su control.
    ''' </summary>
    Public Shared Function CreateProcess(ByVal aCom As cComunArea, ByVal aIdProyecto As Integer, ByVal aFecha As cCIBFecha, ByVal aTitulo As String _
                                         , ByVal aContrato As Integer, ByVal aTipoProceso As Integer, ByVal aIdFase As Integer _
                                         , ByVal MarcarComoVisto As Boolean, ByVal ExecuteRol As Boolean) As cProceso
        aCom.BaseDatos.EjecutarSQL("INSERT INTO agendas (Tipo, Titulo, Fecha, IdProyecto, TipoProceso, IdFase, Creador, FCreacion, FActualizacion) VALUES (?, ?, ?, ?, ?, ?, ?, NOW(), NOW())" _
                                   , CInt(eCatalogAgenda.Proceso), aTitulo, aFecha.Fecha, aIdProyecto, aTipoProceso, aIdFase, aContrato)
        Dim Ag As New cAgenda(aCom)
        Ag.IdAgenda = aCom.BaseDatos.GetValor("SELECT LAST_INSERT_ID()")
        Call New cAgendaTrabajo(aCom) With {.IdAgenda = Ag.IdAgenda, .IdContrato = aContrato, .Modo = eModoAgenda.Responsable, .Control = ExecuteRol, .Visto = MarcarComoVisto}.Insert()
        Ag.LoadXId(Ag.IdAgenda)
        Return Ag.Proceso
    End Function
    ''' <summary>La fase actual del proceso; Recargar la vuelve a leer</summary>
    Public Function CatalogFase(Optional ByVal Recargar As Boolean = False) As cCatalogProcesoFase
        If Recargar OrElse mFase Is Nothing Then
            mFase = New cCatalogProcesoFase(aCom)
            If Not mFase.LoadXId(Agenda.IdFase) Then mFase = Nothing
        End If
        Return mFase
    End Function
    ''' <summary>Los contratos que tienen el control de la fase actual</summary>
    Public ReadOnly Property ContratosFaseActual As List(Of String)
        Get
            Return (From P As cAgendaTrabajo In Agenda.Participantes Where P.Control Select CStr(P.IdContrato)).ToList
        End Get
    End Property
    Public ReadOnly Property Formulario As cCatalogFormulario
        Get
            Return Agenda.Formulario
        End Get
    End Property
    ''' <summary>Solo quien tiene el control puede delegarlo; aEmpleado Nothing es el usuario actual</summary>
    Public Function ElUsuarioActualPuedeDelegarOAniadirDelegado(ByVal aEmpleado As cEmpleado) As Boolean
        Return ContratosFaseActual.Contains(If(aEmpleado Is Nothing, aCom.MiContratoId, aEmpleado.IDContrato).ToString)
    End Function
    ''' <summary>El control pasa de aContratoActual a aContratoNuevo, que se añade como delegado si no participaba</summary>
    Public Function AniadirDelegadoControlDelProceso(ByVal aContratoActual As Integer, ByVal aContratoNuevo As Integer, ByRef Mensaje As String) As Boolean
        aCom.BaseDatos.EjecutarSQL("UPDATE agenda_participantes SET Control = 0 WHERE IdAgenda = ? AND IdContrato = ?", Agenda.IdAgenda, aContratoActual)
        aCom.BaseDatos.EjecutarSQL("INSERT INTO agenda_participantes (IdAgenda, IdContrato, Modo, Control) VALUES (?, ?, ?, 1) ON DUPLICATE KEY UPDATE Control = 1" _
                                   , Agenda.IdAgenda, aContratoNuevo, CInt(eModoAgenda.Delegado))
        If Agenda.LoadXId(Agenda.IdAgenda) Then Return True
        Mensaje = Agenda.UltimoError
        Return False
    End Function
    ''' <summary>
    ''' Busca procesos. Un criterio vacío no filtra: aContrato participa con o sin el control según ContratoTieneControlDelProceso,
    ''' el tipo de proceso, el tipo de la fase actual, parte del título (aAsunto), el creador, finalizados o no (Nothing: todos),
    ''' el tipo de la fase final (0: todos) y los rangos de fechas (aaaa-mm-dd) del proceso, de creación, de la última actualización y de fin.
    ''' </summary>
    Public Shared Function BuscadorDeProcesos(ByVal aCom As cComunArea, ByVal aContrato As String, ByVal aTipoProceso As String, ByVal aTipoDeFase As String _
                                              , ByVal aAsunto As String, ByVal aCreador As String, ByVal ContratoTieneControlDelProceso As Boolean, ByVal Finalizadas As Boolean? _
                                              , Optional ByVal TipoFinal As Integer = 0 _
                                              , Optional ByVal FDesde As String = Nothing, Optional ByVal FHasta As String = Nothing _
                                              , Optional ByVal FNewDesde As String = Nothing, Optional ByVal FNewHasta As String = Nothing _
                                              , Optional ByVal FPendDesde As String = Nothing, Optional ByVal FPendHasta As String = Nothing _
                                              , Optional ByVal FFinDesde As String = Nothing, Optional ByVal FFinHasta As String = Nothing) As List(Of cAgendaInfo)
        Dim SQL As String = "SELECT A.IdAgenda, A.Titulo, A.Fecha, A.IdFase, F.Nombre AS Fase, A.FFin FROM agendas A JOIN fases F ON F.IdFase = A.IdFase WHERE A.Tipo = " & CInt(eCatalogAgenda.Proceso)
        Dim V As New List(Of Object)
        cbasedatos.AniadirFiltro(SQL, V, "EXISTS (SELECT 1 FROM agenda_participantes P WHERE P.IdAgenda = A.IdAgenda AND P.IdContrato = ? AND P.Control = " & If(ContratoTieneControlDelProceso, 1, 0) & ")", aContrato)
        cbasedatos.AniadirFiltro(SQL, V, "A.TipoProceso = ?", aTipoProceso)
        cbasedatos.AniadirFiltro(SQL, V, "F.Tipo = ?", aTipoDeFase)
        cbasedatos.AniadirFiltro(SQL, V, "A.Titulo LIKE CONCAT('%', ?, '%')", aAsunto)
        cbasedatos.AniadirFiltro(SQL, V, "A.Creador = ?", aCreador)
        If Finalizadas.HasValue Then SQL = SQL & If(Finalizadas.Value, " AND A.FFin IS NOT NULL", " AND A.FFin IS NULL")
        If TipoFinal <> 0 Then cbasedatos.AniadirFiltro(SQL, V, "F.EsFinal = 1 AND F.Tipo = ?", TipoFinal)
        Dim Rangos() As String = {"A.Fecha", FDesde, FHasta, "A.FCreacion", FNewDesde, FNewHasta, "A.FActualizacion", FPendDesde, FPendHasta, "A.FFin", FFinDesde, FFinHasta}
        For i As Integer = 0 To Rangos.Length - 1 Step 3
            cbasedatos.AniadirFiltro(SQL, V, "DATE(" & Rangos(i) & ") >= ?", Rangos(i + 1))
            cbasedatos.AniadirFiltro(SQL, V, "DATE(" & Rangos(i) & ") <= ?", Rangos(i + 2))
        Next

        Dim Res As New List(Of cAgendaInfo)
        For Each R As DataRow In aCom.BaseDatos.GetDataTable(SQL & " ORDER BY A.IdAgenda", V.ToArray).Rows
            Res.Add(New cAgendaInfo With {.IdAgenda = R("IdAgenda"), .Titulo = R("Titulo").ToString, .Fecha = R("Fecha"), .IdFase = R("IdFase"), .Fase = R("Fase").ToString _
                                        , .FechaFin = If(IsDBNull(R("FFin")), Nothing, R("FFin"))})
        Next
        Return Res
    End Function
    ''' <summary>
    ''' Lleva el proceso de la agenda aIdAgenda a la fase aIdBifurcacion (la fase destino de la bifurcación). Antes guarda formContent, si no es Nothing,
    ''' en el formulario del proceso, y comprueba lo que piden los indicadores: ValidaControl, que el usuario tiene el control; ValidarBifurcacion, que la
    ''' bifurcación parte de la fase actual; ValidarFormulario, que los campos obligatorios están rellenos; ValidarRespuesta, que hay una respuesta.
    ''' Guarda aRespuesta si se indica. Con EjecutarAccion falso el proceso se queda en su fase; una fase final le pone la fecha de fin.
    ''' </summary>
    ''' <returns>la fase en la que queda el proceso; Nothing y Mensaje si no puede avanzar</returns>
    Public Shared Function sAvanzarProceso_(ByVal aCom As cComunArea, ByVal aIdAgenda As String, ByVal aIdBifurcacion As String, ByVal aRespuesta As String _
                                            , ByVal ValidarBifurcacion As Boolean, ByVal ValidarFormulario As Boolean, ByVal ValidarRespuesta As Boolean _
                                            , ByVal EjecutarAccion As Boolean, ByVal ValidaControl As Boolean, ByRef Mensaje As String, ByVal tmpPath As String _
                                            , Optional ByVal formContent As IList(Of Object) = Nothing) As cCatalogProcesoFase
        Dim Ag As New cAgenda(aCom)
        If Not Ag.LoadXId(aIdAgenda) Then
            Mensaje = Ag.UltimoError
            Return Nothing
        End If
        Dim Actual As cCatalogProcesoFase = If(Ag.EsProceso, Ag.Proceso.CatalogFase, Nothing)
        If Actual Is Nothing Then
            Mensaje = aCom.GetWord("¬(Ws)No se ha podido determinar la fase actual del proceso")
            Return Nothing
        End If
        If ValidaControl AndAlso Not Ag.Proceso.ContratosFaseActual.Contains(aCom.MiContratoId.ToString) Then
            Mensaje = aCom.GetWord("¬(Ws) El usuario no tiene el control del proceso")
            Return Nothing
        End If
        Dim F As cCatalogFormulario = If(formContent IsNot Nothing OrElse ValidarFormulario, Ag.Proceso.Formulario, Nothing)
        If F IsNot Nothing Then
            F.CargarDatosDelformularioXId(aIdAgenda, False, False, False)
            If formContent IsNot Nothing AndAlso Not (F.CargarDatosDelformularioXSerializedJSONContent__(formContent, , Mensaje) _
                                                      AndAlso F.GuardarValoresDelFormulario_(aIdAgenda, Mensaje)) Then Return Nothing
            If ValidarFormulario AndAlso Not F.CamposObligatoriosRellenos(Mensaje) Then Return Nothing
        End If
        If ValidarBifurcacion AndAlso aCom.BaseDatos.GetValor("SELECT COUNT(*) FROM bifurcaciones WHERE IdFaseOrigen = ? AND IdFaseDestino = ?", Actual.IdFase, aIdBifurcacion) = 0 Then
            Mensaje = aCom.GetWord("¬(Ws) La bifurcación no parte de la fase actual")
            Return Nothing
        End If
        If ValidarRespuesta AndAlso cUtilCadena.IsNull(aRespuesta) AndAlso cUtilCadena.IsNull(Ag.Respuesta) Then
            Mensaje = aCom.GetWord("¬(Ws) Falta la respuesta")
            Return Nothing
        End If
        If cUtilCadena.IsNotNull(aRespuesta) Then Ag.AddRespuesta(aRespuesta, False, False)
        If Not EjecutarAccion Then Return Actual

        Dim Nueva As New cCatalogProcesoFase(aCom)
        If Not Nueva.LoadXId(aIdBifurcacion) Then
            Mensaje = aCom.GetWord("¬No existe") & ": " & aIdBifurcacion
            Return Nothing
        End If
        aCom.BaseDatos.EjecutarSQL("UPDATE agendas SET IdFase = ?, FActualizacion = NOW(), FFin = IF(?, NOW(), NULL) WHERE IdAgenda = ?", Nueva.IdFase, Nueva.EsFinal, Ag.IdAgenda)
        Return Nueva
    End Function
End Class
