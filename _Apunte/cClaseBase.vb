''' <summary>Base de las clases de negocio: su área común y el último error</summary>
Public Class cClaseBase
    Protected aCom As cComunArea
    Public UltimoError As String
    Public MensajeDeErrorAlUsuario As String

    Public Sub New(ByVal aComunArea As cComunArea)
        aCom = aComunArea
    End Sub
    ''' <summary>Traza la excepción si Trazar y devuelve un objeto con el mensaje que se muestra al usuario</summary>
    Public Shared Function TrataErrorSTATIC(ByVal ex As Exception, ByVal aCom As cComunArea, ByVal AdicionalInfo As String, ByVal Trazar As Boolean) As cClaseBase
        Dim E As New cClaseBase(aCom) With {.UltimoError = AdicionalInfo & ": " & ex.ToString}
        If Trazar Then Trace.TraceError(E.UltimoError)
        E.MensajeDeErrorAlUsuario = If(aCom Is Nothing, "Error", aCom.GetWord("¬Error")) & ": " & ex.Message
        Return E
    End Function
End Class
