''' <summary>Formulario del catálogo: su estructura (los campos) y los valores de uno de sus registros</summary>
''' <remarks>El catálogo no tiene versiones, nodos variables ni histórico: los parámetros que los piden se aceptan sin efecto.</remarks>
Public Class cCatalogFormulario
    Inherits cClaseBase
    Public IdFormulario As Integer
    Public Nombre As String
    Public IdRegistroDatos As String
    Public PadreId As String
    ''' <summary>0 sin cargar, 1 con la estructura, 2 con los datos de un registro</summary>
    Public EstadoDecarga As Integer
    ''' <summary>Los campos (cDatoProceso) por su nombre en minúsculas</summary>
    Public DatosFormulario As New Collection
    Public Formulario_Renderizado_En_Solo_Lectura As Boolean

    Public Sub New(ByVal aComunArea As cComunArea)
        MyBase.New(aComunArea)
    End Sub
    ''' <summary>Carga el formulario aNombre con su estructura y, si ConDatos, los valores de su registro aIdRegistroDatos</summary>
    ''' <returns>Falso si el formulario no existe</returns>
    Public Function LoadXNombre(ByVal aNombre As String, ByVal aVersion As Object, Optional ByVal ConEstructura As Boolean = True _
                                , Optional ByVal ConDatos As Boolean = False, Optional ByVal aIdRegistroDatos As String = Nothing _
                                , Optional ByVal aPadreId As String = Nothing, Optional ByVal ConHijos As Boolean = False) As Boolean
        Dim Id As Object = aCom.BaseDatos.GetValor("SELECT IdFormulario FROM formularios WHERE Nombre = ?", aNombre)
        If Id Is Nothing Then Return False
        IdFormulario = Id
        Nombre = aNombre
        IdRegistroDatos = aIdRegistroDatos
        PadreId = aPadreId
        EstadoDecarga = 0
        If ConEstructura AndAlso Not CargarEstructuraFormulario(True) Then Return False
        Return Not ConDatos OrElse CargarDatosDelformularioXId(aIdRegistroDatos, ConHijos, False, False)
    End Function
    Public Function CargarEstructuraFormulario(Optional ByVal Recargar As Boolean = False, Optional ByVal ConHijos As Boolean = False) As Boolean
        If EstadoDecarga >= 1 AndAlso Not Recargar Then Return True
        DatosFormulario = New Collection
        For Each R As DataRow In aCom.BaseDatos.GetDataTable("SELECT * FROM formulario_campos WHERE IdFormulario = ? ORDER BY Orden", IdFormulario).Rows
            Dim D As cDatoProceso = If(R("Tipo").ToString = "archivo", New cDatoProcesoArchivo(Me, R), New cDatoProceso(Me, R))
            DatosFormulario.Add(D, D.fColumnName)
        Next
        EstadoDecarga = 1
        Return DatosFormulario.Count > 0
    End Function
    ''' <summary>Carga los valores del registro aIdRegistro; un registro sin valores todavía se carga vacío</summary>
    Public Function CargarDatosDelformularioXId(ByVal aIdRegistro As String, ByVal ConHijos As Boolean, ByVal ConHistorico As Boolean, ByVal SoloLectura As Boolean) As Boolean
        IdRegistroDatos = aIdRegistro
        For Each D As cDatoProceso In DatosFormulario
            D.ObjValor = Nothing
        Next
        For Each R As DataRow In aCom.BaseDatos.GetDataTable("SELECT Campo, Valor FROM formulario_valores WHERE IdRegistro = ? AND IdFormulario = ?", aIdRegistro, IdFormulario).Rows
            If DatosFormulario.Contains(R("Campo")) Then DatosFormulario(R("Campo")).ObjValor = R("Valor")
        Next
        EstadoDecarga = 2
        Return True
    End Function
    ''' <summary>Rellena los campos que llevan un cálculo a partir de los demás valores, con el evaluador de expresiones de System.Data</summary>
    Public Sub EjecucionInternaDeCalculos()
        Dim T As New DataTable
        Dim Calculados As New List(Of cDatoProceso)
        For Each D As cDatoProceso In DatosFormulario
            If cUtilCadena.IsNotNull(D.Calculo) Then
                Calculados.Add(D)
            Else
                T.Columns.Add(D.fColumnName, If(IsNumeric(D.ObjValor), GetType(Double), GetType(String)))
            End If
        Next
        Dim Fila As DataRow = T.Rows.Add()
        For Each C As DataColumn In T.Columns
            If cUtilCadena.IsNotNull(DatosFormulario(C.ColumnName).ObjValor) Then Fila(C) = DatosFormulario(C.ColumnName).ObjValor
        Next
        For Each D As cDatoProceso In Calculados
            T.Columns.Add(D.fColumnName, GetType(Object), D.Calculo)
            D.ObjValor = Fila(D.fColumnName)
        Next
    End Sub
    ''' <summary>Toma los valores enviados por el navegador: objetos {name, value}, como serializa un formulario; un campo que no es del formulario es un error</summary>
    Public Function CargarDatosDelformularioXSerializedJSONContent__(ByVal content As IList(Of Object), Optional ByVal ConHijos As Boolean = False _
                                                                     , Optional ByRef Mensaje As String = Nothing) As Boolean
        For Each Item As IDictionary(Of String, Object) In content
            Dim Campo As String = Item("name").ToString.ToLower.Trim
            If Not DatosFormulario.Contains(Campo) Then
                Mensaje = aCom.GetWord("¬No existe") & ":" & Nombre & ":" & Campo
                Return False
            End If
            DatosFormulario(Campo).ObjValor = Item("value")
        Next
        Return True
    End Function
    ''' <summary>Falso, con el mensaje, si un campo obligatorio está vacío</summary>
    Public Function CamposObligatoriosRellenos(ByRef Mensaje As String) As Boolean
        For Each D As cDatoProceso In DatosFormulario
            If D.Obligatorio AndAlso cUtilCadena.IsNull(D.ObjValor) Then
                Mensaje = aCom.GetWord("¬Campo obligatorio") & ":" & Nombre & ":" & D.fColumnName
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Guarda los valores en el registro Id o, si Id está vacío, en un registro nuevo; el Id queda en IdRegistroDatos.
    ''' Los campos calculados y los de archivo no se guardan aquí.
    ''' </summary>
    Public Function GuardarValoresDelFormulario_(ByVal Id As String, ByRef Mensaje As String) As Boolean
        If Not CamposObligatoriosRellenos(Mensaje) Then Return False
        If cUtilCadena.IsNull(Id) Then
            aCom.BaseDatos.EjecutarSQL("INSERT INTO formulario_registros (IdFormulario, PadreId) VALUES (?, ?)", IdFormulario, PadreId)
            Id = aCom.BaseDatos.GetValor("SELECT LAST_INSERT_ID()").ToString
        End If
        IdRegistroDatos = Id
        For Each D As cDatoProceso In DatosFormulario
            If cUtilCadena.IsNull(D.Calculo) AndAlso Not TypeOf D Is cDatoProcesoArchivo Then SaveASimpleValue(D.fColumnName)
        Next
        Return True
    End Function
    ''' <summary>Guarda el valor de un campo en el registro cargado</summary>
    Public Function SaveASimpleValue(ByVal aCampo As String) As Boolean
        Return GuardarValor(aCampo, "Valor", DatosFormulario(aCampo).ObjValor)
    End Function
    Friend Function GuardarValor(ByVal aCampo As String, ByVal aColumna As String, ByVal aValor As Object) As Boolean
        Return aCom.BaseDatos.EjecutarSQL("INSERT INTO formulario_valores (IdRegistro, IdFormulario, Campo, " & aColumna & ") VALUES (?, ?, ?, ?) " _
                                          & "ON DUPLICATE KEY UPDATE " & aColumna & " = VALUES(" & aColumna & ")", IdRegistroDatos, IdFormulario, aCampo, aValor) > 0
    End Function
    Friend Function LeerValor(ByVal aCampo As String, ByVal aColumna As String) As Object
        Return aCom.BaseDatos.GetValor("SELECT " & aColumna & " FROM formulario_valores WHERE IdRegistro = ? AND IdFormulario = ? AND Campo = ?", IdRegistroDatos, IdFormulario, aCampo)
    End Function
End Class
