''' <summary>Modo en que participa un contrato en una agenda</summary>
Public Enum eModoAgenda
    Responsable = 1
    Delegado = 2
    NotificacioConComentarios = 3
    NotificacionSinComentarios = 4
End Enum
