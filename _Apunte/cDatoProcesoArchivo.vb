''' <summary>Campo archivo de un formulario: su valor es el nombre del archivo y su contenido se guarda aparte</summary>
Public Class cDatoProcesoArchivo
    Inherits cDatoProceso

    Public Sub New(ByVal aFormulario As cCatalogFormulario, ByVal R As DataRow)
        MyBase.New(aFormulario, R)
    End Sub
    ''' <summary>Guarda el contenido del archivo en el registro del formulario</summary>
    Public Function SubirFichero(ByVal Buffer() As Byte) As Boolean
        Return F.GuardarValor(fColumnName, "Fichero", Buffer)
    End Function
    ''' <summary>Escribe el contenido del archivo en Ruta; Falso si el campo no tiene archivo</summary>
    Public Function ExtractFichero(ByVal Ruta As String) As Boolean
        Dim B As Object = F.LeerValor(fColumnName, "Fichero")
        If cUtilCadena.IsNull(B) Then Return False
        IO.File.WriteAllBytes(Ruta, B)
        Return True
    End Function
    ''' <summary>Vacía el campo: su nombre y su contenido</summary>
    Public Function BorrarFichero() As Boolean
        ObjValor = Nothing
        Return F.GuardarValor(fColumnName, "Valor", Nothing) AndAlso F.GuardarValor(fColumnName, "Fichero", Nothing)
    End Function
End Class
