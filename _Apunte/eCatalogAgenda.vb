''' <summary>Tipos de agenda</summary>
Public Enum eCatalogAgenda
    Proceso = 1
    Reunion = 2
    Tarea = 3
End Enum
