''' <summary>
''' Conexión a la base de datos. Los comandos se ejecutan dentro de la transacción abierta, si la hay,
''' y toman sus valores como parámetros posicionales (?).
''' </summary>
Public Class cbasedatos
    Public ReadOnly ConnectionString As cConexionString
    Protected Conexion As MySqlConnection
    Protected Transaccion As MySqlTransaction

    Protected Sub New(ByVal aConexionString As cConexionString)
        ConnectionString = aConexionString
        Conexion = New MySqlConnection(aConexionString.Cadena)
    End Sub
    ''' <summary>Devuelve el objeto de base de datos del tipo de la conexión: MariaDB (o MySQL)</summary>
    Public Shared Function GetApropiateBDObject(ByVal aConexionString As cConexionString) As cbasedatos
        Select Case UCase(aConexionString.TipoBD)
            Case "MARIADB", "MYSQL"
                Return New cbasedatos(aConexionString)
            Case Else
                Throw New NotSupportedException("Tipo de base de datos no soportado: " & aConexionString.TipoBD)
        End Select
    End Function
    Public ReadOnly Property Estado As ConnectionState
        Get
            Return Conexion.State
        End Get
    End Property
    Public Sub Abrir()
        Conexion.Open()
    End Sub
    ''' <summary>Vuelve a abrir la conexión si no está abierta</summary>
    Public Sub ReAbrir()
        If Conexion.State = ConnectionState.Open Then Return
        Conexion.Close()
        Conexion.Open()
    End Sub
    Public Sub Cerrar()
        Conexion.Close()
    End Sub
    Public Sub BeginTransaction()
        Transaccion = Conexion.BeginTransaction()
    End Sub
    Public Sub CommitTransaction()
        Transaccion.Commit()
        Transaccion = Nothing
    End Sub
    Public Sub RollbackTransaction()
        Transaccion.Rollback()
        Transaccion = Nothing
    End Sub

    Protected Function Comando(ByVal SQL As String, ByVal Valores() As Object) As MySqlCommand
        Dim C As New MySqlCommand(SQL, Conexion, Transaccion)
        For Each V As Object In Valores
            C.Parameters.Add(New MySqlParameter With {.Value = If(V, DBNull.Value)})
        Next
        Return C
    End Function
    Public Function EjecutarSQL(ByVal SQL As String, ByVal ParamArray Valores() As Object) As Integer
        Using C As MySqlCommand = Comando(SQL, Valores)
            Return C.ExecuteNonQuery()
        End Using
    End Function
    Public Function GetValor(ByVal SQL As String, ByVal ParamArray Valores() As Object) As Object
        Using C As MySqlCommand = Comando(SQL, Valores)
            Return C.ExecuteScalar()
        End Using
    End Function
    Public Function GetDataTable(ByVal SQL As String, ByVal ParamArray Valores() As Object) As DataTable
        Dim T As New DataTable
        Using C As MySqlCommand = Comando(SQL, Valores), R As MySqlDataReader = C.ExecuteReader()
            T.Load(R)
        End Using
        Return T
    End Function
    ''' <summary>Añade a la consulta SQL la condición, con su valor como parámetro, si el valor no está vacío</summary>
    Public Shared Sub AniadirFiltro(ByRef SQL As String, ByVal Valores As List(Of Object), ByVal Condicion As String, ByVal Valor As Object)
        If cUtilCadena.IsNull(Valor) Then Return
        SQL = SQL & " AND " & Condicion
        Valores.Add(Valor)
    End Sub
End Class
