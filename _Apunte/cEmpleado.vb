Public Class cEmpleado
    Inherits cUsuario

    Public Sub New(ByVal aCom As cComunArea)
        MyBase.New(aCom.BaseDatos)
    End Sub
    ''' <summary>
    ''' Empleados que cumplen todos los criterios indicados; un criterio vacío no filtra.
    ''' TextoBusqueda es parte del nombre, sin distinguir acentos. deshabilitados: True solo los deshabilitados, False solo los habilitados, Nothing todos.
    ''' </summary>
    ''' <returns>los empleados por su contrato</returns>
    Public Shared Function EmpleadosXVariosCriteriosDeBusqueda(ByVal aCom As cComunArea, ByVal aDNI As String, ByVal aContrato As String _
                                                               , ByVal aIdArea As String, ByVal aIdPuesto As String, ByVal aAlias As String _
                                                               , ByVal TextoBusqueda As String, ByVal deshabilitados As Boolean?) As Collection
        Dim SQL As String = "SELECT * FROM empleados WHERE 1 = 1"
        Dim V As New List(Of Object)
        cbasedatos.AniadirFiltro(SQL, V, "DNI = ?", aDNI)
        cbasedatos.AniadirFiltro(SQL, V, "IdContrato = ?", aContrato)
        cbasedatos.AniadirFiltro(SQL, V, "IdArea = ?", aIdArea)
        cbasedatos.AniadirFiltro(SQL, V, "IdPuesto = ?", aIdPuesto)
        cbasedatos.AniadirFiltro(SQL, V, "Alias = ?", aAlias)
        cbasedatos.AniadirFiltro(SQL, V, "Nombre LIKE CONCAT('%', ?, '%')", TextoBusqueda)
        If deshabilitados.HasValue Then cbasedatos.AniadirFiltro(SQL, V, "Habilitado = ?", Not deshabilitados.Value)

        Dim Res As New Collection
        For Each R As DataRow In aCom.BaseDatos.GetDataTable(SQL & " ORDER BY Nombre", V.ToArray).Rows
            Dim E As New cEmpleado(aCom)
            E.Cargar(R)
            Res.Add(E, E.IDContrato.ToString)
        Next
        Return Res
    End Function
End Class
