''' <summary>Área común de la sesión: la base de datos, la configuración, las opciones y el usuario conectado</summary>
Public Class cComunArea
    Public ReadOnly BaseDatos As cbasedatos
    Public AppKey As String
    Public IPConexion As String
    Public SessionAppPath As String
    Public RutaFicherosTemporales As String
    Public Opciones As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Configuracion As New System.Collections.Specialized.NameValueCollection
    Public LoginID As String
    Public MiToken As String
    Public MiContratoId As Integer
    Public MiEmpleadoObject As cEmpleado

    Public Sub New(ByVal BD As cbasedatos)
        BaseDatos = BD
    End Sub
    Public Sub Reabrir()
        BaseDatos.ReAbrir()
    End Sub
    Public Sub LeerOpciones()
        Opciones.Clear()
        For Each R As DataRow In BaseDatos.GetDataTable("SELECT Clave, Valor FROM opciones").Rows
            Opciones(R("Clave")) = R("Valor").ToString
        Next
    End Sub
    ''' <summary>Toma la configuración de la aplicación; sin la clave RutaFicherosTemporales, los temporales van a la carpeta temporal del sistema</summary>
    Public Sub CargarConfiguracionYVisibilidades(ByVal aAppSettings As System.Collections.Specialized.NameValueCollection)
        Configuracion = aAppSettings
        RutaFicherosTemporales = If(aAppSettings("RutaFicherosTemporales"), IO.Path.GetTempPath)
    End Sub
    ''' <summary>Minutos de validez de un token de WS: la opción MinutosTokenWS, si no la configuración con esa clave, si no 20</summary>
    Public Function EstablecerTipoValWS_MinutosToken() As Integer
        Dim V As String = Nothing
        If Not Opciones.TryGetValue("MinutosTokenWS", V) Then V = Configuracion("MinutosTokenWS")
        Return If(IsNumeric(V), CInt(V), 20)
    End Function
    ''' <summary>Carga los datos generales del usuario del contrato: su contrato y su empleado</summary>
    Public Sub BuscarDatosGenerales_ConIdContrato(ByVal aContrato As Integer)
        Dim E As New cEmpleado(Me)
        If Not E.LoadXContrato(aContrato) Then Throw New ArgumentException(GetWord("¬No existe") & ": " & aContrato)
        MiContratoId = E.IDContrato
        MiEmpleadoObject = E
    End Sub
    ''' <summary>Texto que se muestra al usuario: la marca ¬ señala la palabra</summary>
    Public Function GetWord(ByVal aTexto As String) As String
        Return aTexto.Replace("¬", String.Empty)
    End Function
    ''' <summary>Carpeta física de los temporales, creada si falta</summary>
    Public Function GetPhysycalTmpPath() As String
        Return IO.Directory.CreateDirectory(RutaFicherosTemporales).FullName
    End Function
End Class
