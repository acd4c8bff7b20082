''' <summary>Una fila del buscador de procesos</summary>
Public Class cAgendaInfo
    Public IdAgenda As Integer
    Public Titulo As String
    Public Fecha As Date
    Public IdFase As Integer
    Public Fase As String
    Public FechaFin As Date?
End Class
