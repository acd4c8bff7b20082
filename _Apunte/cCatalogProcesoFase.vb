''' <summary>Una fase del catálogo de un tipo de proceso</summary>
Public Class cCatalogProcesoFase
    Inherits cClaseBase
    Public IdFase As Integer
    Public Nombre As String
    Public EsFinal As Boolean
    Public FormularioXParaLaFaseEnSoloLectura As Boolean

    Public Sub New(ByVal aComunArea As cComunArea)
        MyBase.New(aComunArea)
    End Sub
    ''' <summary>
    ''' Returns False and leaves the fields unchanged when fases has no row for aIdFase. CBool on
    ''' EsFinal and SoloLectura expects those columns to hold a value.
    ''' </summary>
    Public Function LoadXId(ByVal aIdFase As Object) As Boolean
        Dim T As DataTable = aCom.BaseDatos.GetDataTable("SELECT * FROM fases WHERE IdFase = ?", aIdFase)
        If T.Rows.Count = 0 Then Return False
        IdFase = T.Rows(0)("IdFase")
        Nombre = T.Rows(0)("Nombre").ToString
        EsFinal = CBool(T.Rows(0)("EsFinal"))
        FormularioXParaLaFaseEnSoloLectura = CBool(T.Rows(0)("SoloLectura"))
        Return True
    End Function
    ''' <summary>Las fases destino de las bifurcaciones visibles de esta fase, por su IdFase</summary>
    Public ReadOnly Property Bifurcaciones_Visibles As Collection
        Get
            ' Each read runs the query again and builds a new collection, with one more query per
            ' destination to load it.
            Bifurcaciones_Visibles = New Collection
            For Each R As DataRow In aCom.BaseDatos.GetDataTable("SELECT IdFaseDestino FROM bifurcaciones WHERE IdFaseOrigen = ? AND Visible = 1", IdFase).Rows
                Dim F As New cCatalogProcesoFase(aCom)
                ' If the destination has no row in fases, F keeps IdFase 0 and is still added,
                ' under the key "0".
                F.LoadXId(R(0))
                Bifurcaciones_Visibles.Add(F, F.IdFase.ToString)
            Next
        End Get
    End Property
End Class
