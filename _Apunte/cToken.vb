''' <summary>Tokens de autenticación</summary>
Public Class cToken
    Public Enum TiposDeAutenticacion
        Login = 0
        TokenWebSeal = 1
    End Enum

    ''' <summary>
    ''' Guarda un token nuevo del tipo indicado para el contrato y devuelve su clave.
    ''' UnicoDelContrato borra antes los tokens de ese tipo del contrato. Si Caduca, expira en aFechaExpiracion o, si falta, a los MinutosExpiracion minutos.
    ''' AdicionalInfo es para un registro de accesos, que este back end no guarda.
    ''' </summary>
    Public Shared Function CrearToken(ByVal aCom As cComunArea, ByVal aContrato As String, ByVal aTipo As TiposDeAutenticacion _
                                      , ByVal UnicoDelContrato As Boolean, ByVal Caduca As Boolean _
                                      , Optional ByVal aFechaExpiracion As Date? = Nothing, Optional ByVal MinutosExpiracion As Integer = 0 _
                                      , Optional ByVal AdicionalInfo As String = Nothing, Optional ByVal aLoginID As String = Nothing) As String
        Dim B(31) As Byte
        Security.Cryptography.RandomNumberGenerator.Create().GetBytes(B)
        Dim Clave As String = BitConverter.ToString(B).Replace("-", String.Empty)
        Dim Expira As Date? = Nothing
        If Caduca Then Expira = If(aFechaExpiracion, Now.AddMinutes(MinutosExpiracion))
        If UnicoDelContrato Then aCom.BaseDatos.EjecutarSQL("DELETE FROM tokens WHERE IdContrato = ? AND Tipo = ?", aContrato, CInt(aTipo))
        aCom.BaseDatos.EjecutarSQL("INSERT INTO tokens (Clave, IdContrato, Tipo, Expira, LoginID) VALUES (?, ?, ?, ?, ?)", Clave, aContrato, CInt(aTipo), Expira, aLoginID)
        Return Clave
    End Function
End Class
