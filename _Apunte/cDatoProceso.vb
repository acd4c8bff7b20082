''' <summary>Un campo de un formulario con su valor en el registro cargado</summary>
Public Class cDatoProceso
    Protected F As cCatalogFormulario
    Public fColumnName As String
    Public Obligatorio As Boolean
    Public Calculo As String
    Public ObjValor As Object

    Public Sub New(ByVal aFormulario As cCatalogFormulario, ByVal R As DataRow)
        F = aFormulario
        fColumnName = R("Nombre").ToString.ToLower
        Obligatorio = CBool(R("Obligatorio"))
        Calculo = R("Calculo").ToString
    End Sub
    Public Overrides Function ToString() As String
        Return Convert.ToString(ObjValor)
    End Function
End Class
