''' <summary>Un usuario: los datos del empleado de un contrato y los de su acceso</summary>
Public Class cUsuario
    ''' <summary>
    ''' Employee data is loaded through BD, which the caller supplies already connected; this class
    ''' never opens or closes it.
    ''' </summary>
    Protected BD As cbasedatos
    Public IDContrato As Integer
    Public DNI As String
    Public UserAlias As String
    Public Nombre As String
    Public Password As String
    Public IdArea As Integer
    Public IdPuesto As Integer
    Public Habilitado As Boolean

    Public Sub New(ByVal aBD As cbasedatos)
        BD = aBD
    End Sub
    ''' <summary>
    ''' Takes only the first employees row for the contract. Returns False and leaves every field
    ''' unchanged when no row matches.
    ''' </summary>
    Public Function LoadXContrato(ByVal aContrato As Object) As Boolean
        Dim T As DataTable = BD.GetDataTable("SELECT * FROM empleados WHERE IdContrato = ?", aContrato)
        If T.Rows.Count = 0 Then Return False
        Cargar(T.Rows(0))
        Return True
    End Function
    Protected Sub Cargar(ByVal R As DataRow)
        IDContrato = R("IdContrato")
        DNI = R("DNI")
        ' Alias, Nombre and Password go through ToString, so a DBNull there becomes an empty
        ' string. The other columns are converted directly.
        UserAlias = R("Alias").ToString
        Nombre = R("Nombre").ToString
        Password = R("Password").ToString
        IdArea = R("IdArea")
        IdPuesto = R("IdPuesto")
        Habilitado = CBool(R("Habilitado"))
    End Sub
End Class
