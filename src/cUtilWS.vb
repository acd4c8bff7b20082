Imports _Apunte
Imports _Comunes

Public Class cUtilWS
    Public Shared Function Inicializar_MiCom(ByRef MensajeError As String, ByVal app As String, ByVal aAppSettings As System.Collections.Specialized.NameValueCollection) As _Apunte.cComunArea
        Dim aCom = Inicializar_ComunAreaYBD_(System.Web.Hosting.HostingEnvironment.ApplicationPhysicalPath, aAppSettings, MensajeError _
                                        , IIf(_Comunes.cUtilCadena.IsNull(app), Nothing, app), Nothing, False)

        If aCom Is Nothing Then Return Nothing

        aCom.Reabrir()

        Return aCom
    End Function
    Public Shared Sub Finalizar_MiCom(ByVal C As _Apunte.cComunArea)
        If Not C Is Nothing AndAlso Not C.BaseDatos Is Nothing Then C.BaseDatos.Cerrar()
    End Sub
    Public Shared Function Inicializar_ComunAreaYBD_(ByVal AppPath As String _
                      , ByVal aAppSettings As System.Collections.Specialized.NameValueCollection _
                      , ByRef Mensaje As String _
                      , ByVal aKey As String _
                      , ByVal aKeyRoot As String _
                      , ByVal OmitCryp As Boolean
                        ) As _Apunte.cComunArea

        'si la conexión es correcta se establece la base de datos logueada del objeto compartido
        Dim BD As _Comunes.cbasedatos = Nothing
        If Not ConexionInicialALaBaseDeDatos(Mensaje, BD, aKey, aKeyRoot, OmitCryp, aAppSettings) Then
            Mensaje = "Inicializar_ComunAreaYBD_->" & Mensaje
            Return Nothing
        End If
        Mensaje = Mensaje & "Inicializar_ComunAreaYBD_->CargandopCCom"
        Dim pCCom As New _Apunte.cComunArea(BD)
        'ahora que sabemos la Base de Datos activa podemos reabrirla y colocar el area comun logica del usuario que señala esta clave de datos

        BD.ReAbrir()

        pCCom.AppKey = aKey
        pCCom.IPConexion = BD.ConnectionString.GetParametro("Data Source")
        pCCom.LeerOpciones()
        pCCom.CargarConfiguracionYVisibilidades(aAppSettings)

        pCCom.SessionAppPath = AppPath

        Return pCCom


    End Function

    Public Shared Function ConexionInicialALaBaseDeDatos(ByRef Mensaje As String, ByRef BD As _Comunes.cbasedatos _
                                                         , ByVal aKey As String _
                                                         , ByVal aKeyRoot As String _
                                                         , ByVal OmitCryp As Boolean _
                                                         , ByVal aAppSettings As System.Collections.Specialized.NameValueCollection) As Boolean
        Try




            Dim info As _UtilMiravia.cCadenaConexInfo = _UtilMiravia.cUtilMiravia.ConexionInicialALaBaseDeDatos_plusInfo(aAppSettings _
                                                  , aKey, aKeyRoot, OmitCryp, Mensaje)

            Dim ConexS As New _Comunes.cConexionString(info.cadenaconex, info.estilo, info.tipoConex, info.tipoBD_)
            If _Comunes.cUtilCadena.IsNull(info.cadenaconex) Then
                Mensaje = aKeyRoot & "-" & aKey & " StringConexion Not Found"
                Return False
            End If
            BD = _Comunes.cbasedatos.GetApropiateBDObject(ConexS)
            BD.Abrir()


            Return BD.Estado = ConnectionState.Open

        Catch ex As Exception
            Mensaje = "Exception conecting DataBase:" & vbNewLine & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Crea un token de validación para el WS, a partir de la información de seguridad de la sesión actual del aCom
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <param name="Mensaje"></param>
    ''' <param name="Desde_ParaLog">Indica la página donde se produce la autenticación ["Login.Aspx",...]</param>
    ''' <param name="Lugar_ParaLog">Indica el proceso dentro de la pagina donde se realiza la autenticación ["ValidarLogin"...]</param>
    ''' <param name="TipoAutenticacion_ParaLog">["Login","TokenPulsera","Windows"...]</param>
    ''' <returns>devuelve la clave en formato string del token de validación</returns>
    ''' <remarks></remarks>
    Public Shared Function CrearTokenWS(ByVal aCom As _Apunte.cComunArea, ByRef Mensaje As String _
                                        , ByVal Desde_ParaLog As String _
                                        , ByVal Lugar_ParaLog As String _
                                        , ByVal TipoAutenticacion_ParaLog As String _
                                        , ByVal AdicionalInfo_ParaLog As String _
                                        ) As String
        If aCom Is Nothing Then Return String.Empty

        Dim MinutosExpiracion As Integer = aCom.EstablecerTipoValWS_MinutosToken()

        aCom.MiToken = _Apunte.cToken.CrearToken(aCom, aCom.MiContratoId.ToString, _Apunte.cToken.TiposDeAutenticacion.TokenWebSeal, False, True, , MinutosExpiracion, , aCom.LoginID)

        Return aCom.MiToken
    End Function

    ''' <summary>
    ''' Valida un Token de autenticación de Web Services
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <param name="aToken">Clave del Token a validar</param>
    ''' <param name="Mensaje"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Identifica en token como "Token-Web-Seal"
    ''' 
    ''' </remarks>
    Public Shared Function ValidarTokenWS(ByVal aCom As _Apunte.cComunArea, ByVal aToken As String, ByRef Mensaje As String _
                                          , ByVal Desde_ParaLog As String _
                                          , ByVal Lugar_ParaLog As String _
                                          , ByVal TipoAutenticacion_ParaLog As String _
                                          , ByVal AdicionalInfo_ParaLog As String _
                                          ) As Boolean
        Try
            Dim Tok As New _Apunte.cTokenWebSeal(aCom, AdicionalInfo_ParaLog)
            Tok.ClaveToken = aToken
            If Not Tok.Load(Mensaje) Then Return False


            If Not Tok.Validar(Mensaje) Then Return False

            'Cargar al usuario del Token
            Dim U As New _Apunte.cUsuario(aCom.BaseDatos)

            If Not U.LoadXContrato(Tok.Contrato) Then
                Mensaje = aCom.GetWord("¬(WS) Error al cargar los datos de usuario")
                Return False
            End If

            'Autenticar el usuario del token
            If Not New _Apunte.cLogin(aCom, System.Web.HttpContext.Current.Request) With {.Ultimo_Login = U.UserAlias}.ValidarLogin_XDNI(U.DNI, U.Password, Desde_ParaLog, AdicionalInfo_ParaLog, Lugar_ParaLog, , , Mensaje, TipoAutenticacion_ParaLog) Then
                Mensaje = aCom.GetWord("¬El usuario no tiene acceso a la aplicación")
                Return False
            End If


            Call aCom.BuscarDatosGenerales_ConIdContrato(Tok.Contrato)

            aCom.MiToken = Tok.ClaveToken
            Return True
        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "ValidarTokenWS")
            Return False
        End Try

    End Function

    Public Shared Function Exceptio2MensajeDeErrorAlUsuario(ByVal ex As Exception, ByVal aCom As _Apunte.cComunArea, ByVal AdicionalInfo As String) As String
        Exceptio2MensajeDeErrorAlUsuario = _Apunte.cClaseBase.TrataErrorSTATIC(ex, aCom, AdicionalInfo, True).MensajeDeErrorAlUsuario
    End Function
    
#Region "GESTION GENERICA DE FORMULARIOS"
    Public Shared Function pGetFormulario(ByVal aCom As _Apunte.cComunArea, ByVal NBFormulario As String, ByVal IdRegistroDatos As String, ByVal PadreId As String _
                                            , ByRef Mensaje As String _
                                            ) As _Apunte.cCatalogFormulario
        Try

            If _Comunes.cUtilCadena.IsNull(NBFormulario) Then
                Mensaje = aCom.GetWord("¬Error falta el nombre del formulario")
                Return Nothing
            End If

            Dim ConDatos As Boolean = _Comunes.cUtilCadena.IsNotNull(IdRegistroDatos)
            Dim F As New _Apunte.cCatalogFormulario(aCom)
            'cargar la estructura del formulario y los datos
            If Not F.LoadXNombre(NBFormulario, Nothing, True, ConDatos, IdRegistroDatos, PadreId, True) Then
                Mensaje = aCom.GetWord("¬Error al cargar la estructura del formulario")
                Return Nothing
            End If

            F.EjecucionInternaDeCalculos()


            pGetFormulario = F

        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pGetFormulario:" & NBFormulario & "," & IdRegistroDatos & ")")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserta o modifica un formulario de Document Builder
    ''' </summary>
    ''' <param name="aCom">Area Común</param>
    ''' <param name="NBFormulario">Nombre del formulario</param>
    ''' <param name="IdRegistroDatos">Identificador del registro de datos a introducir. Para nuevo registro se pasa cadena vacia. Viene del servicio pGetFormulario si el formulario tiene vinculo a Proceso es el IdAgenda del empleado activo, 
    ''' en caso de reunión es el IdReunion (idagenda)</param>
    ''' <param name="PadreId">El Identificador del Padre a cuyos hijos pertenecerán los registros a introduicr. 
    ''' Si el formulario no fuera de nodo variable se pone PadreId="0", si fuera de nodo variable y esta raiz no tiene padre 0 y si en casos excepcionales el Padre no lo fuera pone el valor deseado.</param>
    ''' <param name="Mensaje">En caso de error devuelve el mensaje de error. </param>
    ''' <returns>si devuelve nothing se ha producido un error en cuyo caso Mensaje lo contiene. Si acaba con Éxito retorna el Identificador del último registro introducido con exito
    ''' Devolera String.Empty si el formulario no concordaba con los identificadores enviados al servicio.
    ''' </returns>
    ''' <remarks>
    ''' El valor IdRegistroDatos debe enviarse para que el sistema realice las validaciones correspondientes
    ''' en un formulario de nodo variable identifica al padre de los hijos a crear
    ''' </remarks>
    Public Shared Function pSetFormulario(ByVal aCom As _Apunte.cComunArea, ByVal NBFormulario As String _
                                          , ByVal IdRegistroDatos As String _
                                          , ByVal PadreId As String _
                                          , ByVal content As IList(Of Object) _
                                          , ByRef Mensaje As String _
                                          ) As String
        Try
            Dim F As _Apunte.cCatalogFormulario = pGetFormulario(aCom, NBFormulario, IdRegistroDatos, PadreId, Mensaje)
            If F Is Nothing Then Return Nothing

            Return pSetFormulario(aCom, F, content, Mensaje)
        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pSetFormulario:" & NBFormulario & "," & IdRegistroDatos & ")")
            Return Nothing
        End Try
    End Function
    Public Shared Function pSetFormulario(ByVal aCom As _Apunte.cComunArea _
                                          , ByVal F As _Apunte.cCatalogFormulario _
                                          , ByVal content As IList(Of Object) _
                                          , ByRef Mensaje As String _
                                          ) As String
        Try
            'cargar los datos en el formulario
            If Not F.CargarDatosDelformularioXSerializedJSONContent__(content, , Mensaje) Then Return Nothing
            'guardar los datos del formulario
            If Not F.GuardarValoresDelFormulario_(F.IdRegistroDatos, Mensaje) Then
                Mensaje = aCom.GetWord("¬Error al guardar los datos del formulario") & ":" & Mensaje
                Return Nothing
            End If
            Return F.IdRegistroDatos

        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pSetFormulario:" & F.Nombre & "," & F.IdRegistroDatos & ")")
            Return Nothing
        End Try
    End Function
#End Region
#Region "TRAMSPORTE DE FILES ENTRE EL CLIENTE Y EL SERVIDOR"
    Protected Shared Function GetDatoArchivo(ByVal aCom As _Apunte.cComunArea _
                                    , ByVal F As _Apunte.cCatalogFormulario _
                                    , ByVal NbCampo As String _
                                    , ByRef Mensaje As String _
                                    ) As _Apunte.cDatoProcesoArchivo
        If F Is Nothing Then Return Nothing
        NbCampo = NbCampo.ToLower.Trim
        If F.DatosFormulario.Contains(NbCampo.ToLower.Trim) Then
            Mensaje = String.Empty
            Return CType(F.DatosFormulario(NbCampo), _Apunte.cDatoProcesoArchivo)
        Else
            Mensaje = aCom.GetWord("¬No existe") & ":" & F.Nombre & ":" & NbCampo
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Devuelve el file asociado a un formulario con datos, el campo tipo file directamente JQ en JS via._UtilWS.pGetFile_FromForm
    ''' </summary>
    ''' <param name="aCom">area común</param>
    ''' <param name="aFormName">Nombre del formulario</param>
    ''' <param name="aIdRowvalue">identificador (IdAgenda o IDReunion) del formulario o de la fase del proceso)</param>
    ''' <param name="aIdParent">Identificador del padre si es una fila repetible y no el ultimo nivel será "0", si es una fila dentro del ultimo nivel hará referencia al idrowvalue del padre</param>
    ''' <param name="NbCampo">Nombre del campo (name) del elemento Input File a obtener</param>
    ''' <param name="OutFileName">Si viene en blanco al devolver una copia del file se actualiza con el nombre del file subido.</param>
    ''' <param name="Mensaje">En caso de error Mensaje lo devuelve</param>
    ''' <returns>array de bytes, se supone que OUtFileName contendrá el nombre del file</returns>
    ''' <remarks></remarks>
    Public Shared Function pGetFile_FromForm(ByVal aCom As _Apunte.cComunArea, ByVal aFormName As String, ByVal aIdRowvalue As String, ByVal aIdParent As String _
                                    , ByVal NbCampo As String _
                                    , ByRef OutFileName As String _
                                    , ByRef Mensaje As String _
                                    ) As Byte()
        Dim Tmp As String = String.Empty
        Try

            Dim F As _Apunte.cCatalogFormulario = pGetFormulario(aCom, aFormName, aIdRowvalue, aIdParent, Mensaje)
            If F Is Nothing Then Return Nothing
            Dim aDato As cDatoProcesoArchivo = GetDatoArchivo(aCom, F, NbCampo, Mensaje)
            If aDato Is Nothing Then Return Nothing

            If cUtilCadena.IsNull(OutFileName) Then OutFileName = aDato.ToString

            'creamos un nombre aleatorio
            Tmp = aCom.RutaFicherosTemporales
            Tmp = Tmp & "\" & Guid.NewGuid.ToString
            Tmp = Tmp.Replace("\\\", "\").Replace("\\", "\")

            'extraemos el file del flujo
            If aDato.ExtractFichero(Tmp) Then
                Return System.IO.File.ReadAllBytes(Tmp)
            Else
                Mensaje = aCom.GetWord("¬Error al descargar el archivo") & ":" & F.Nombre & ":" & NbCampo
                If _Comunes.cUtilCadena.IsNull(OutFileName) Then Mensaje = Mensaje & ". " & aCom.GetWord("¬No existe")
                Return Nothing
            End If

        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pGetFile_FromForm:" & aFormName & "," & aIdRowvalue & "," & NbCampo & ")")
            Return Nothing
        Finally
            'borramos el archivo
            If Not _Comunes.cUtilCadena.IsNull(Tmp) AndAlso System.IO.File.Exists(Tmp) Then System.IO.File.Delete(Tmp)
        End Try
    End Function
#End Region
#Region "UPLOAD FILES A LA BASE DE DATOS"
    ''' <summary>
    ''' Sube un archivo a la base de datos asociándolo al campo archivo del formulario especificado.
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <param name="aFormName">Nombre del formualario</param>
    ''' <param name="aIdRowvalue">El Identificador de la fila del formulario a grabar</param>
    ''' <param name="aIdParent">El identificador del padre, funciona cuando son formularios de nodos variables o con pestañas, si no es el caso se indica String.empty</param>
    ''' <param name="NbCampo">Nombre del campo archivo a actualizar</param>
    ''' <param name="FileName">Nombre del archivo a subir</param>
    ''' <param name="Buffer"></param>
    ''' <param name="Mensaje">si se produce error devuelve el mensaje</param>
    ''' <returns>retorna false en caso de error</returns>
    ''' <remarks></remarks>
    Public Shared Function pSetFile_FromForm(ByVal aCom As _Apunte.cComunArea _
                                       , ByVal aFormName As String, ByVal aIdRowvalue As String, ByVal aIdParent As String _
                                       , ByVal NbCampo As String _
                                       , ByVal FileName As String _
                                       , ByVal Buffer() As Byte _
                                       , ByRef Mensaje As String _
                                       ) As Boolean
        Dim Tran_ As Boolean = False
        Dim saveSql_ As Boolean = False
        Try

            Dim F As _Apunte.cCatalogFormulario = pGetFormulario(aCom, aFormName, aIdRowvalue, aIdParent, Mensaje)
            If F Is Nothing Then Return Nothing
            Dim aDato As cDatoProcesoArchivo = GetDatoArchivo(aCom, F, NbCampo, Mensaje)
            If aDato Is Nothing Then Return Nothing


            aCom.BaseDatos.BeginTransaction()
            Tran_ = True

            If aDato.ToString <> FileName Then
                aDato.ObjValor = FileName
                saveSql_ = F.SaveASimpleValue(aDato.fColumnName)
            Else
                saveSql_ = True
            End If


            If saveSql_ Then
                saveSql_ = aDato.SubirFichero(Buffer)
                Return saveSql_
            Else
                Mensaje = aCom.GetWord("¬Error al cargar el archivo") & ":" & aFormName & "-" & NbCampo
                Return False
            End If

        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pSetFile_FromForm:" & aFormName & "," & aIdRowvalue & "," & NbCampo & ")")
            Return False
        Finally
            If Tran_ Then
                If saveSql_ Then
                    aCom.BaseDatos.CommitTransaction()
                Else
                    aCom.BaseDatos.rollbacktransaction()
                End If
            End If
        End Try

    End Function
    Public Shared Function pDropFile_FromForm(ByVal aCom As _Apunte.cComunArea _
                                       , ByVal aFormName As String, ByVal aIdRowvalue As String, ByVal aIdParent As String _
                                       , ByVal NbCampo As String _
                                       , ByRef Mensaje As String _
                                       ) As Boolean
        Dim Tran_ As Boolean = False
        Dim saveSql_ As Boolean = False
        Try

            Dim F As _Apunte.cCatalogFormulario = pGetFormulario(aCom, aFormName, aIdRowvalue, aIdParent, Mensaje)
            If F Is Nothing Then Return False
            Dim aDato As cDatoProcesoArchivo = GetDatoArchivo(aCom, F, NbCampo, Mensaje)
            If aDato Is Nothing Then Return False


            Return aDato.BorrarFichero()

        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pSetFile_FromForm:" & aFormName & "," & aIdRowvalue & "," & NbCampo & ")")
            Return False
        Finally
            If Tran_ Then
                If saveSql_ Then
                    aCom.BaseDatos.CommitTransaction()
                Else
                    aCom.BaseDatos.rollbacktransaction()
                End If
            End If
        End Try

    End Function
#End Region
#Region "GESTION DE PROCESOS"
#Region "BUSQUEDAS"

    Public Shared Function pBuscarProcesosPendientesDeUnaAccionDelUsuario(ByVal aCom As _Apunte.cComunArea _
                                        , ByVal aContrato As String _
                                        , ByVal aTipoProceso As String _
                                        , ByVal aTipoDeFase As String _
                                        , ByRef Mensaje As String _
                                        ) As System.Collections.Generic.List(Of cAgendaInfo)

        Try
            Mensaje = String.Empty
            Return cProceso.BuscadorDeProcesos(aCom, aContrato, aTipoProceso, aTipoDeFase, String.Empty, String.Empty, True, False)
        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pBuscarProcesosPendientesDeUnaAccionDelUsuario")
        End Try


    End Function
    Public Shared Function pBuscarProcesosPendientesComoNotificado(ByVal aCom As _Apunte.cComunArea _
                                        , ByVal aContrato As String _
                                        , ByVal aTipoProceso As String _
                                        , ByVal aTipoDeFase As String _
                                        , ByRef Mensaje As String _
                                        ) As System.Collections.Generic.List(Of cAgendaInfo)
        Try
            Mensaje = String.Empty
            If Not IsNumeric(aContrato) Then
                Mensaje = aCom.GetWord("¬No existe")
                Return Nothing
            End If

            Return cProceso.BuscadorDeProcesos(aCom, aContrato, aTipoProceso, aTipoDeFase, String.Empty, String.Empty, False, False)
        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pBuscarProcesosPendientesComoNotificado")
        End Try


    End Function
    Public Shared Function pBuscarProcesos(ByVal aCom As _Apunte.cComunArea _
                                            , ByVal Contrato As String _
                                            , ByVal TipoProceso As String _
                                            , ByVal TipoDeFase As String _
                                            , ByVal Asunto As String _
                                            , ByVal creador As String _
                                            , ByVal ContratoTieneControlDelProceso? As Boolean _
                                            , ByVal Finalizadas? As Boolean _
                                            , ByVal TipoFinal As Integer _
                                            , ByVal FDesde As String _
                                            , ByVal FHasta As String _
                                            , ByVal FNewDesde As String _
                                            , ByVal FNewHasta As String _
                                            , ByVal FPendDesde As String _
                                            , ByVal FPendHasta As String _
                                            , ByVal FFinDesde As String _
                                            , ByVal FFinHasta As String _
                                            , ByRef Mensaje As String _
                                            ) As System.Collections.Generic.List(Of cAgendaInfo)

        Try
            Mensaje = String.Empty

            Return cProceso.BuscadorDeProcesos(aCom, Contrato, TipoProceso, TipoDeFase, Asunto, creador _
                                               , (If(ContratoTieneControlDelProceso Is Nothing, False, ContratoTieneControlDelProceso)), Finalizadas, TipoFinal _
                                               , FDesde, FHasta, FNewDesde, FNewHasta, FPendDesde, FPendHasta, FFinDesde, FFinHasta)
        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pBuscarProcesos")
        End Try


    End Function

#End Region
#Region "RECUPERAR INFORMACION DEL PROCESO"
    Public Shared Function pProceso_FormularioActual(ByVal aCom As _Apunte.cComunArea _
                                        , ByVal aIdAgenda As String _
                                        , ByRef Mensaje As String _
                                        ) As _Apunte.cCatalogFormulario
        Try
            Dim F As cCatalogFormulario = Nothing
            Dim Ag As cAgenda = pGetAgenda(aCom, aIdAgenda, Mensaje)
            If Ag Is Nothing Then Return Nothing


            'Si no existe devuelve nulo
            If Not Ag.PuedeConsultar(aCom.MiEmpleadoObject) Then
                Mensaje = aCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado")
                Return Nothing
            End If
            Dim EnEdicion As Boolean = Ag.PuedeEditarElFormulario(aCom.MiEmpleadoObject)
            'si es un proceso devolvemos el formulario actual and&d disponemos de los permisos
            If Ag.EsProceso Then

                Dim CF As cCatalogProcesoFase = Ag.Proceso.CatalogFase(True)
                If CF Is Nothing Then
                    Mensaje = aCom.GetWord("¬(Ws)No se ha podido determinar la fase actual del proceso")
                    Return Nothing
                End If


                'indagar quien tiene el permiso

                Dim BP As Integer = 0

                'vemos si el usuario es uno de los dueños de la fase

                If Ag.Proceso.ContratosFaseActual.Contains(aCom.MiContratoId.ToString) Then
                    EnEdicion = True
                    BP = 1
                End If

                F = Ag.Proceso.Formulario
                'si falta el solo rol de responsable, si el usuario tiene permisos jerárquicos entonces  continua
                If BP = 0 Then
                    EnEdicion = False

                End If
                'si el formulario de la fase es en solo lectura
                If CF.FormularioXParaLaFaseEnSoloLectura Then EnEdicion = False
            Else 'si no es un proceso
                F = Ag.Formulario
            End If
            If F Is Nothing Then
                Return Nothing
            End If
            If F.EstadoDecarga < 1 Then
                'nos aseguramos que el formulario contiene sus datos, de ocurrir un bug al instanciar el objeto con datos esta característica lo asegura
                F.LoadXNombre(F.Nombre, Nothing)
            End If

            If Not F.CargarEstructuraFormulario(,) Then
                Mensaje = aCom.GetWord("¬Error al cargar la estructura del formulario")
                Return Nothing
            End If

            If Not F.CargarDatosDelformularioXId(aIdAgenda, False, False, False) Then
                Mensaje = aCom.GetWord("¬Error al cargar los datos del formulario")
                Return Nothing
            End If

            F.EjecucionInternaDeCalculos()

            F.Formulario_Renderizado_En_Solo_Lectura = Not EnEdicion

            Return F
        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pProceso_FormularioActual(Agenda=" & aIdAgenda & ")")
        End Try


    End Function

    ''' <summary>
    ''' Busca las diferentes bifurcaciones que tiene una fase del proceso siempre que el usuario pueda avanzarlo.
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <param name="aIdAgenda"></param>
    ''' <param name="Mensaje"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pBifurcacionesVisibles(ByVal aCom As _Apunte.cComunArea _
                                        , ByVal aIdAgenda As String _
                                        , ByRef Mensaje As String _
                                        ) As Collection
        Try
            Dim Ag As cAgenda = pGetAgenda(aCom, aIdAgenda, Mensaje)
            If Ag Is Nothing Then Return Nothing
            Return pBifurcacionesVisibles(aCom, Ag, Mensaje)

        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pBifurcacionesVisibles(" & aIdAgenda & ")")
        End Try

    End Function
    Public Shared Function pBifurcacionesVisibles(ByVal aCom As _Apunte.cComunArea _
                                        , ByVal Ag As cAgenda _
                                        , ByRef Mensaje As String _
                                        ) As Collection
        If Ag Is Nothing Then Return Nothing
        Return pBifurcacionesVisibles(aCom, Ag.Proceso, Mensaje)


    End Function
    Public Shared Function pBifurcacionesVisibles(ByVal aCom As _Apunte.cComunArea _
                                        , ByVal aProceso As _Apunte.cProceso _
                                        , ByRef Mensaje As String _
                                        ) As Collection
        If aProceso Is Nothing Then Return New Collection
        Dim CF As cCatalogProcesoFase = aProceso.CatalogFase(True)
        If CF Is Nothing Then
            Mensaje = aCom.GetWord("¬(Ws)No se ha podido determinar la fase actual del proceso")
            Return Nothing
        End If
        If Not aProceso.ContratosFaseActual.Contains(aCom.MiContratoId.ToString) Then
            Mensaje = aCom.GetWord("¬(Ws) El usuario no tiene el control del proceso")
            If CF.EsFinal Then
                Mensaje = Mensaje & ". " & aCom.GetWord("¬proceso finalizado")
            End If
            Return Nothing
        End If

        Return aProceso.CatalogFase.Bifurcaciones_Visibles
    End Function
    Public Shared Function pGetProcess(ByVal aCom As _Apunte.cComunArea, ByVal aIdAgenda As String _
                                    , ByRef Mensaje As String _
                                    ) As _Apunte.cProceso
        Try
            Dim Ag As cAgenda = pGetAgenda(aCom, aIdAgenda, Mensaje)
            If Ag Is Nothing Then Return Nothing
            If Not Ag.Tipo = eCatalogAgenda.Proceso Then
                Mensaje = aCom.GetWord("¬(WS) No es un proceso")
                Return Nothing
            End If

            Return Ag.Proceso


        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pGetProcess(" & aIdAgenda & ")")
        End Try
    End Function
    ''' <summary>
    ''' Busca una agenda (proceso, reunión o tarea) y devuelve su objeto 
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <param name="aIdAgenda"></param>
    ''' <param name="Mensaje"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pGetAgenda(ByVal aCom As _Apunte.cComunArea _
                                        , ByVal aIdAgenda As String _
                                        , ByRef Mensaje As String _
                                        ) As cAgenda
        Try
            If Not IsNumeric(aIdAgenda) Then
                Mensaje = "¬Parámetros no válidos"
                Return Nothing
            End If

            Dim Ag As New _Apunte.cAgenda(aCom)
            If Not Ag.LoadXId(aIdAgenda) Then
                Mensaje = Ag.UltimoError
                Return Nothing
            End If
            Return Ag
        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pGetAgenda(" & aIdAgenda & ")")
        End Try


    End Function
    ''' <summary>
    ''' Actualiza la fecha de modificación del proceso y lanza notificaciones
    ''' </summary>
    ''' <param name="A"></param>
    ''' <param name="ActualizarFecha">si se desea actualizar la fecha del proceso la fecha del sistema</param>
    ''' <param name="Notificar">Si es 1 NO notifica solo hace visible la agenda en el escritorio de los participantes
    ''' Si es 2 Notifica y hce la agenda visible en los escritorios de los participantes
    ''' Si es 3 NO Notifica ni hace visible la agenda en el escritorio de los participantes
    '''   </param>
    ''' <remarks></remarks>
    Protected Shared Sub pAuxActualizarFechaYNotificar(ByVal A As _Apunte.cAgenda, ByVal ActualizarFecha As Boolean, ByVal Notificar As Integer)
        If ActualizarFecha Then A.Actualizar_FechaDeActualizacion()
        If Notificar > 0 AndAlso Notificar < 3 Then A.CambiarANoVistoRestoDeParticipantes(True, Notificar >= 2, Notificar = 1)

    End Sub
#End Region
#Region "CREAR INSTANCIAS DE PROCESOS"
    ''' <summary>
    ''' Genera una instancia o nuevo proceso
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <param name="aIdProyecto">Clave del tipo de proceso del proceso a crear</param>
    ''' <param name="aContrato">ClaveContrato del usuario que solicita el proceso</param>
    ''' <param name="aTipoProceso">Código del tipo de proceso</param>
    ''' <param name="aIdFase">Clave de la fase inicial del proceso a crear</param>
    ''' <param name="Mensaje"></param>
    ''' <returns>En caso de error retorna nothing</returns>
    ''' <remarks>Si el formulario del proceso no está vacio la creación del proceso lanzará un error</remarks>
    Public Shared Function pCrearProceso(ByVal aCom As _Apunte.cComunArea _
                                , ByVal aIdProyecto As String _
                                , ByVal aFecha As _Comunes.cCIBFecha _
                                , ByVal aTitulo As String _
                                , ByVal aContrato As String _
                                , ByVal aTipoProceso As String _
                                , ByVal aIdFase As String _
                                , ByVal MarcarComoVisto As Boolean _
                                , ByVal ExecuteRol As Boolean _
                                , ByRef Mensaje As String _
                                ) As _Apunte.cProceso

        Try
            If Not IsNumeric(aIdProyecto) OrElse
                     Not IsNumeric(aTipoProceso) OrElse
                     Not IsNumeric(aContrato) OrElse
                     Not IsNumeric(aIdFase) Then
                Mensaje = "¬Parámetros no válidos"
                Return Nothing
            End If
            Return cProceso.CreateProcess(aCom, Integer.Parse(aIdProyecto), aFecha, aTitulo, Integer.Parse(aContrato), Integer.Parse(aTipoProceso), Integer.Parse(aIdFase), MarcarComoVisto, ExecuteRol)


        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pCrearProceso")
            Return Nothing
        End Try
    End Function
#End Region
#Region "TRANSICIONES DE ESTADO DEL PROCESO"
    ''' <summary>
    ''' Desplaza un proceso a una nueva fase en función de la bifurcación elegida y los cálculos o restricciones adicionales de la fase
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <param name="aIdAgenda">Sí el proyecto de la fase tiene historico el identificador acumula el historico de trabajos y respuestas de cada fase, si no es uina agenda histórica la agenda original
    ''' </param>
    ''' <param name="aIdBifurcacion">Identificador de la nueva o actual fase que se desprende de la bifurcación ejecutada en la noria del proceso. Es el idcatalogproFase devuelto por _UtilWS.pBifurcacionesDisponibles</param>
    ''' <param name="ValidarBifurcacion">Si es verdadero el servicio validará que es posible avanzar el proyecto por dicha bifurcación. Se comprueba que el formulario de la fase destino tiene todos los campos obligatorios rellenos
    ''' Se puda finalizazr la fase actual debido a la FASE DESTINO (No hay restricciones por el ROL LOCAL de la fase actual). En otras palabras si avanzar la fase actual a la bifurcación seleccionada no produce estados imposibles.</param>
    ''' <param name="ValidarFormulario">Si es VERDADERO se permitira avanzar la fase daod que son validos los datos de usuario tecleados en pantalla.</param>
    ''' <param name="ValidarRespuesta">Si es verdadero valida que la ajencia de trabajo del proyecto actual tiene una respuesta diferente de nulo y del elemento por defecto</param>
    ''' <param name="EjecutarAccion">Si es verdadero simula que el usuario pulsa directamente sobre la bifurcación el botón de avanzar que se genera automáticamente.
    ''' Se certifica que el usuario no tiene el generador de bifurcaciones oculto. Que la fase almacena una bifurcación del tipo visible. Que el formulario es valido en función de la bifurcación seleccionada.
    ''' Sí se indica FALSO se almacena el último valor del formulario pero la fase actual no cambia, el proyecto se queda en dicha fase y retornara True siempre que los datos del formulario son válidos
    ''' </param>
    ''' <param name="ValidaQueelusuarioTengaControlDeLaFase">si es VERDADERO sólo el empleado con la firma propietario podrá avanzar la fase, de ser falso devolvería error</param>
    ''' <param name="formContent">Datos del formulario que se van a almacenar antes de cambiar de estado, si se envia un formulario vació encontrado y no se establece obligatoriedad de envio 
    ''' de bifurcaciones o respuestas se avanzaría una fase sin almacenar/borrar los datos introducidos por el usuario. Si se envía como valor Nothing se mantine el último estado del formulario
    ''' almacenado sin modificaciones
    ''' Si se envia null se identifica como si fuera un formulario valido sin contenido
    ''' </param>
    ''' <param name="Mensaje"></param>
    ''' <returns>Si todo ok nos devuelve la nueva fase del nuevo estado actual, si no devuelve Nothing y un mensaje de error</returns>
    ''' <remarks></remarks>
    Public Shared Function pAvanzarProceso(ByVal aCom As _Apunte.cComunArea _
                                            , ByVal aIdAgenda As String _
                                            , ByVal aIdBifurcacion As String _
                                            , ByVal aRespuesta As String _
                                            , ByVal ValidarFormulario As Boolean _
                                            , ByVal ValidarBifurcacion As Boolean _
                                            , ByVal ValidarRespuesta As Boolean _
                                            , ByVal EjecutarAccion As Boolean _
                                            , ByVal ValidaQueelusuarioTengaControlDeLaFase As Boolean _
                                            , ByVal formContent As IList(Of Object) _
                                            , ByRef Mensaje As String _
                                            ) As cCatalogProcesoFase
        Try
            Mensaje = String.Empty

            Dim newfase As cCatalogProcesoFase = _Apunte.cProceso.sAvanzarProceso_(aCom, aIdAgenda, aIdBifurcacion, aRespuesta, ValidarBifurcacion, ValidarFormulario, ValidarRespuesta, EjecutarAccion, ValidaQueelusuarioTengaControlDeLaFase _
                                                                                   , Mensaje, aCom.GetPhysycalTmpPath, formContent)


            If newfase Is Nothing Or cUtilCadena.IsNotNull(Mensaje) Then
                Return newfase
            End If

            Return newfase

        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pAvanzarProceso(" & aIdAgenda & "," & aIdBifurcacion & ")")
        End Try

    End Function
#End Region
#Region "GESTION DE PARTICIPANTES, DELEGADO Y RESPUESTAS"
#Region "ALTAS EN LOS DATOS"
    ''' <summary>
    ''' Elimina el control individual o permisos del proceso o tarea sobre 'el usuario actual y le añade el contrato especificado como parte interesada notificada
    ''' </summary>
    ''' <param name="aCom">Area común del usuario actual</param>
    ''' <param name="aContrato">Contrato a añadir como participante</param>
    ''' <param name="aIdProceso">Id de la agenda a la que se a añadir el participante, puede ser proceso o Tarea</param>
    ''' <param name="aModo">Modo en que el participante participará, en concreto si el proceso en concreto tiene permitido que además de avisarle de los cambios estado podrá añadir comentarios. es NotificacioConComentarios O NotificacionSinComentarios para tareas
    ''' teniendo como resultado que tendrán control del proceso aunque sólo se podrá actualizar el estado del proceso siempre que estén los permisos la fase</param>
    ''' <param name="Notificar">Si es 1 NO notifica solo hace visible la agenda en el escritorio de los participantes
    ''' Si es 2 Notifica y hce la agenda visible en los escritorios de los participantes
    ''' Si es 3 NO Notifica ni hace visible la agenda en el escritorio de los participantes
    ''' </param>
    ''' <param name="Mensaje">Cadena donde devolver sí el método hubiera casusado error</param>
    ''' <returns></returns>
    ''' <remarks>En Tareas el modo Comentable es indiferente</remarks>
    Public Shared Function pNuevoParticipanteNotificado(ByVal aCom As _Apunte.cComunArea, ByVal aIdProceso As String _
                                                        , ByVal aContrato As String _
                                                        , ByVal aModo As _Apunte.eModoAgenda _
                                                        , ByVal Notificar As Integer _
                                                        , ByRef Mensaje As String _
                                                        ) As Boolean
        Try
            Dim Ag As cAgenda = pGetAgenda(aCom, aIdProceso, Mensaje)
            If Ag Is Nothing Then Return Nothing
            Dim Em As New _Apunte.cEmpleado(aCom)
            If Not Em.LoadXContrato(aContrato) Then
                Mensaje = aCom.GetWord("¬No existe")
                Return False
            End If
            If Not Ag.Participantes.Contains(Em.IDContrato) Then
                Dim Pa As cAgendaTrabajo = Ag.AddParticipante(Em, aModo, Mensaje)
                If Pa Is Nothing Then Return False
                Pa.Insert()
                pAuxActualizarFechaYNotificar(Ag, True, Notificar)
            End If

            Return True

        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pNuevoParticipanteNotificado(idProceso=" & aIdProceso & ",Contrato=" & aContrato & ")")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Retira el control de un proceso al usuario aIdAgenda y añadimos al procceso como uso Delegado al aContrato
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <param name="aIdProceso">Identificador del proceso que se desea delegar</param>
    ''' <param name="aContrato">Contrato del nuevo delegado</param>
    ''' <returns></returns>
    ''' <remarks>El participante puede ser ya un participante actual implica también en este caso que también recibió la proposición de ser parte interesada</remarks>
    Public Shared Function pNuevoDelegado(ByVal aCom As _Apunte.cComunArea _
                                                , ByVal aIdProceso As String _
                                                , ByVal aContrato As String _
                                                , ByVal Notificar As Integer _
                                                , ByRef Mensaje As String _
                                                ) As Boolean
        '''try to delegate the process for the current user 
        Try
            Dim Ag As cAgenda = pGetAgenda(aCom, aIdProceso, Mensaje)
            If Ag Is Nothing Then Return False
            Dim Em As New _Apunte.cEmpleado(aCom)
            If Not Em.LoadXContrato(aContrato) Then
                Mensaje = aCom.GetWord("¬No existe")
                Return False
            End If

            If Not Ag.EsProceso Then Return True
            If Not Ag.Proceso.ElUsuarioActualPuedeDelegarOAniadirDelegado(Nothing) Then

                Mensaje = aCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado")
                Return False
            End If

            If Not Ag.Proceso.AniadirDelegadoControlDelProceso(aCom.MiContratoId, Em.IDContrato, Mensaje) Then
                Return False
            End If
            pAuxActualizarFechaYNotificar(Ag, True, Notificar)

            Mensaje = String.Empty
            Return True


        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pNuevoDelegado(idProceso=" & aIdProceso & ",Contrato=" & aContrato & ")")
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Añade una respuesta a la agenda, o fase del proceso, si hubiera ya una seleccionada borraría todos los registros marcando a la nueva como la activa
    ''' </summary>
    ''' <param name="aCom">Area común</param>
    ''' <param name="aIdProceso">identificador del proceso</param>
    ''' <param name="aRespuesta">Respuesta seleccionada dentro de las disponibles</param>
    ''' <param name="Notificar">Si es 1 NO notifica solo hace visible la agenda en el escritorio de los participantes
    ''' Si es 2 Notifica y hce la agenda visible en los escritorios de los participantes
    ''' Si es 3 NO Notifica ni hace visible la agenda en el escritorio de los participantes
    ''' </param>
    ''' <param name="Mensaje">si se produce un error esta lo devuelve</param>
    ''' <returns>Devuelve true si todo correcto</returns>
    ''' <remarks></remarks>
    Public Shared Function pNuevaRespuesta(ByVal aCom As _Apunte.cComunArea _
                                            , ByVal aIdProceso As String _
                                            , ByVal aRespuesta As String _
                                            , ByVal Notificar As Integer _
                                            , ByRef Mensaje As String _
                                            ) As Boolean
        Try

            Dim Ag As cAgenda = pGetAgenda(aCom, aIdProceso, Mensaje)
            If Ag Is Nothing Then Return False

            Return Ag.AddRespuesta(aRespuesta, Notificar = 2, Notificar = 1 OrElse Notificar = 2)


        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pNuevaRespuesta(idProceso=" & aIdProceso & ")")
            Return False
        End Try
    End Function

#End Region

#End Region
#End Region
#Region "GESTION DE USUARIOS"
    ''' <summary>
    ''' Busca empleados en base a unos criterios de busqueda
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <param name="aDNI"></param>
    ''' <param name="aContrato"></param>
    ''' <param name="aAlias"></param>
    ''' <param name="TextoBusqueda">texto parcial sin acentos del nombre del empleado a buscar</param>
    ''' <param name="aIdArea"></param>
    ''' <param name="aIdPuesto"></param>
    ''' <param name="Habilitado"></param>
    ''' <param name="Mensaje"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pBuscarUsuarios(ByVal aCom As _Apunte.cComunArea _
                                            , ByVal aDNI As String _
                                            , ByVal aContrato As String _
                                            , ByVal aAlias As String _
                                            , ByVal TextoBusqueda As String _
                                            , ByVal aIdArea As String _
                                            , ByVal aIdPuesto As String _
                                            , ByVal Habilitado? As Boolean _
                                            , ByRef Mensaje As String _
                                            ) As Collection


        Try
            Mensaje = String.Empty

            Return cEmpleado.EmpleadosXVariosCriteriosDeBusqueda(aCom, aDNI, aContrato, aIdArea, aIdPuesto, aAlias _
                                                                 , TextoBusqueda, Not Habilitado)
        Catch ex As Exception
            Mensaje = Exceptio2MensajeDeErrorAlUsuario(ex, aCom, "pBuscarUsuarios")
            Return Nothing
        End Try


    End Function
#End Region
End Class
