''' <summary>Una agenda: un proceso, una reunión o una tarea, con sus participantes</summary>
Public Class cAgenda
    Inherits cClaseBase
    Public IdAgenda As Integer
    Public Tipo As eCatalogAgenda
    Public Titulo As String
    Public Fecha As Date
    Public IdProyecto As Integer
    Public IdFase As Integer
    Public Respuesta As String
    ''' <summary>Los participantes (cAgendaTrabajo) por su contrato</summary>
    Public Participantes As New Collection
    Private mProceso As cProceso

    Public Sub New(ByVal aComunArea As cComunArea)
        MyBase.New(aComunArea)
    End Sub
    Public Function LoadXId(ByVal aIdAgenda As Object) As Boolean
        Dim T As DataTable = aCom.BaseDatos.GetDataTable("SELECT * FROM agendas WHERE IdAgenda = ?", aIdAgenda)
        If T.Rows.Count = 0 Then
            UltimoError = aCom.GetWord("¬No existe") & ": " & aIdAgenda
            Return False
        End If
        IdAgenda = T.Rows(0)("IdAgenda")
        Tipo = T.Rows(0)("Tipo")
        Titulo = T.Rows(0)("Titulo").ToString
        Fecha = T.Rows(0)("Fecha")
        IdProyecto = T.Rows(0)("IdProyecto")
        IdFase = T.Rows(0)("IdFase")
        Respuesta = T.Rows(0)("Respuesta").ToString
        Participantes = New Collection
        For Each R As DataRow In aCom.BaseDatos.GetDataTable("SELECT * FROM agenda_participantes WHERE IdAgenda = ?", IdAgenda).Rows
            Participantes.Add(New cAgendaTrabajo(aCom) With {.IdAgenda = IdAgenda, .IdContrato = R("IdContrato"), .Modo = R("Modo"), .Control = CBool(R("Control")), .Visto = CBool(R("Visto"))}, R("IdContrato").ToString)
        Next
        mProceso = Nothing
        Return True
    End Function
    Public ReadOnly Property EsProceso As Boolean
        Get
            Return Tipo = eCatalogAgenda.Proceso
        End Get
    End Property
    ''' <summary>El proceso de la agenda, Nothing si no es un proceso</summary>
    Public ReadOnly Property Proceso As cProceso
        Get
            If mProceso Is Nothing AndAlso EsProceso Then mProceso = New cProceso(aCom, Me)
            Return mProceso
        End Get
    End Property
    ''' <summary>El formulario del tipo de proceso de la agenda, con su estructura; Nothing si no tiene</summary>
    Public ReadOnly Property Formulario As cCatalogFormulario
        Get
            Dim N As Object = aCom.BaseDatos.GetValor("SELECT F.Nombre FROM procesos_tipo P JOIN formularios F ON F.IdFormulario = P.IdFormulario WHERE P.IdProyecto = ?", IdProyecto)
            If N Is Nothing Then Return Nothing
            Formulario = New cCatalogFormulario(aCom)
            Formulario.LoadXNombre(N, Nothing)
        End Get
    End Property
    Public Function PuedeConsultar(ByVal E As cEmpleado) As Boolean
        Return E IsNot Nothing AndAlso Participantes.Contains(E.IDContrato.ToString)
    End Function
    ''' <summary>Solo un participante que tiene el control</summary>
    Public Function PuedeEditarElFormulario(ByVal E As cEmpleado) As Boolean
        Return PuedeConsultar(E) AndAlso Participantes(E.IDContrato.ToString).Control
    End Function
    ''' <summary>Añade el empleado a los participantes; hay que insertarlo después. Nothing y Mensaje si ya participa.</summary>
    Public Function AddParticipante(ByVal E As cEmpleado, ByVal aModo As eModoAgenda, ByRef Mensaje As String) As cAgendaTrabajo
        If Participantes.Contains(E.IDContrato.ToString) Then
            Mensaje = aCom.GetWord("¬Ya es participante") & ": " & E.IDContrato
            Return Nothing
        End If
        AddParticipante = New cAgendaTrabajo(aCom) With {.IdAgenda = IdAgenda, .IdContrato = E.IDContrato, .Modo = aModo}
        Participantes.Add(AddParticipante, E.IDContrato.ToString)
    End Function
    ''' <summary>Guarda la respuesta como la activa de la agenda, en lugar de la anterior, y si HacerVisible la marca como no vista para los demás</summary>
    Public Function AddRespuesta(ByVal aRespuesta As String, ByVal Notificar As Boolean, ByVal HacerVisible As Boolean) As Boolean
        Respuesta = aRespuesta
        AddRespuesta = aCom.BaseDatos.EjecutarSQL("UPDATE agendas SET Respuesta = ?, FActualizacion = NOW() WHERE IdAgenda = ?", aRespuesta, IdAgenda) = 1
        If HacerVisible Then CambiarANoVistoRestoDeParticipantes(True, Notificar, Not Notificar)
    End Function
    Public Sub Actualizar_FechaDeActualizacion()
        aCom.BaseDatos.EjecutarSQL("UPDATE agendas SET FActualizacion = NOW() WHERE IdAgenda = ?", IdAgenda)
    End Sub
    ''' <summary>Para los participantes que no son el usuario actual: la agenda pasa a no vista si NoVisto, y a notificada si Notificar y no SoloVisible</summary>
    Public Sub CambiarANoVistoRestoDeParticipantes(ByVal NoVisto As Boolean, ByVal Notificar As Boolean, ByVal SoloVisible As Boolean)
        aCom.BaseDatos.EjecutarSQL("UPDATE agenda_participantes SET Visto = IF(?, 0, Visto), Notificado = IF(?, 1, Notificado) WHERE IdAgenda = ? AND IdContrato <> ?" _
                                   , NoVisto, Notificar AndAlso Not SoloVisible, IdAgenda, aCom.MiContratoId)
    End Sub
End Class
