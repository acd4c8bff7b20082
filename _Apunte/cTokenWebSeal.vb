''' <summary>Token de autenticación de los servicios web ("Token-Web-Seal")</summary>
Public Class cTokenWebSeal
    Inherits cClaseBase
    Public ClaveToken As String
    Public Contrato As Integer
    Public Tipo As cToken.TiposDeAutenticacion
    Public Expira As Date?

    ''' <param name="AdicionalInfo">para un registro de accesos, que este back end no guarda</param>
    Public Sub New(ByVal aComunArea As cComunArea, ByVal AdicionalInfo As String)
        MyBase.New(aComunArea)
    End Sub
    ''' <summary>Carga el token de clave ClaveToken</summary>
    Public Function Load(ByRef Mensaje As String) As Boolean
        Dim T As DataTable = aCom.BaseDatos.GetDataTable("SELECT IdContrato, Tipo, Expira FROM tokens WHERE Clave = ?", ClaveToken)
        If T.Rows.Count = 0 Then
            Mensaje = aCom.GetWord("¬(WS) Token no válido")
            Return False
        End If
        Contrato = T.Rows(0)("IdContrato")
        Tipo = T.Rows(0)("Tipo")
        If Not IsDBNull(T.Rows(0)("Expira")) Then Expira = T.Rows(0)("Expira")
        Return True
    End Function
    ''' <summary>Un token de otro tipo o caducado no es válido</summary>
    Public Function Validar(ByRef Mensaje As String) As Boolean
        If Tipo <> cToken.TiposDeAutenticacion.TokenWebSeal Then
            Mensaje = aCom.GetWord("¬(WS) Token no válido")
        ElseIf Expira < Now Then
            Mensaje = aCom.GetWord("¬(WS) Token caducado")
        Else
            Return True
        End If
        Return False
    End Function
End Class
