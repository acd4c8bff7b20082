''' <summary>Participación de un contrato en una agenda</summary>
Public Class cAgendaTrabajo
    Inherits cClaseBase
    Public IdAgenda As Integer
    Public IdContrato As Integer
    Public Modo As eModoAgenda
    ''' <summary>Tiene el control de la fase actual</summary>
    Public Control As Boolean
    Public Visto As Boolean

    Public Sub New(ByVal aComunArea As cComunArea)
        MyBase.New(aComunArea)
    End Sub
    Public Sub Insert()
        aCom.BaseDatos.EjecutarSQL("INSERT INTO agenda_participantes (IdAgenda, IdContrato, Modo, Control, Visto) VALUES (?, ?, ?, ?, ?)" _
                                   , IdAgenda, IdContrato, CInt(Modo), Control, Visto)
    End Sub
End Class
