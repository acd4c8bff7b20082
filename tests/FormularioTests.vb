''' <summary>
''' Checks saving and reading back Gasto forms through the web-service calls, each test on a fresh
''' session. It covers updates, the computed total, file upload, replacement and deletion, and the
''' messages for missing required fields and unknown form or field names.
''' </summary>
Public Class FormularioTests
    <Fact>
    Public Sub UnFormularioGuardadoSeLeeConSuCalculo()
        Dim aCom As cComunArea = Sesion()
        Dim Mensaje As String = String.Empty
        Dim Id As String = cUtilWS.pSetFormulario(aCom, "Gasto", "", "0", Valores("concepto", "Hotel", "importe", "40", "cantidad", "3"), Mensaje)
        Assert.True(IsNumeric(Id), Mensaje)
        ' Saving again under the returned Id updates that record and returns the same Id. Only the
        ' fields sent change, so concepto stays Hotel.
        Assert.Equal(Id, cUtilWS.pSetFormulario(aCom, "Gasto", Id, "0", Valores("cantidad", "2"), Mensaje))
        Dim F As cCatalogFormulario = cUtilWS.pGetFormulario(aCom, "Gasto", Id, "0", Mensaje)
        Assert.Equal("Hotel", F.DatosFormulario("concepto").ToString)
        Assert.Equal("2", F.DatosFormulario("cantidad").ToString)
        ' total follows the update: importe 40 × cantidad 2 = 80, not the 120 of the first save.
        Assert.Equal("80", F.DatosFormulario("total").ToString)
    End Sub
    <Fact>
    Public Sub UnArchivoSubidoSeDescargaIgualYTrasBorrarloYaNoEsta()
        Dim aCom As cComunArea = Sesion()
        Dim Mensaje As String = String.Empty
        Dim Id As String = cUtilWS.pSetFormulario(aCom, "Gasto", "", "0", Valores("concepto", "Tren"), Mensaje)
        Dim Bytes() As Byte = {0, 1, 2, 255, 10, 13}
        Assert.True(cUtilWS.pSetFile_FromForm(aCom, "Gasto", Id, "0", "Justificante", "billete.pdf", Bytes, Mensaje), Mensaje)
        Dim Nombre As String = Nothing
        ' The file is uploaded as "Justificante" and read as "justificante", so field names are
        ' expected to match regardless of case. The bytes include 0, 255 and line breaks to show
        ' they come back unchanged.
        Assert.Equal(Bytes, cUtilWS.pGetFile_FromForm(aCom, "Gasto", Id, "0", "justificante", Nombre, Mensaje))
        Assert.Equal("billete.pdf", Nombre)
        Dim Otro() As Byte = {7, 8}
        ' A second upload to the same field replaces the content instead of adding another file.
        Assert.True(cUtilWS.pSetFile_FromForm(aCom, "Gasto", Id, "0", "Justificante", "billete.pdf", Otro, Mensaje), Mensaje)
        Assert.Equal(Otro, cUtilWS.pGetFile_FromForm(aCom, "Gasto", Id, "0", "justificante", Nombre, Mensaje))
        Assert.True(cUtilWS.pDropFile_FromForm(aCom, "Gasto", Id, "0", "justificante", Mensaje))
        Nombre = Nothing
        ' Once dropped, the download gives Nothing, and the reason appears only in Mensaje.
        Assert.Null(cUtilWS.pGetFile_FromForm(aCom, "Gasto", Id, "0", "justificante", Nombre, Mensaje))
        Assert.Contains("Error al descargar el archivo", Mensaje)
    End Sub
    <Fact>
    Public Sub SeRechazanElObligatorioVacioYLosNombresQueNoExisten()
        Dim aCom As cComunArea = Sesion()
        Dim Mensaje As String = String.Empty
        ' Omitting concepto is rejected as a missing required field. An unknown field such as
        ' color is rejected by name.
        Assert.Null(cUtilWS.pSetFormulario(aCom, "Gasto", "", "0", Valores("importe", "5"), Mensaje))
        Assert.Contains("Campo obligatorio:Gasto:concepto", Mensaje)
        Assert.Null(cUtilWS.pSetFormulario(aCom, "Gasto", "", "0", Valores("concepto", "x", "color", "rojo"), Mensaje))
        Assert.Contains("No existe:Gasto:color", Mensaje)
        Assert.Null(cUtilWS.pGetFormulario(aCom, "", "", "0", Mensaje))
        Assert.Contains("falta el nombre del formulario", Mensaje)
        Assert.Null(cUtilWS.pGetFormulario(aCom, "Otro", "", "0", Mensaje))
        Assert.Contains("Error al cargar la estructura del formulario", Mensaje)
        Assert.Null(cUtilWS.pGetFile_FromForm(aCom, "Gasto", "1", "0", "foto", Nothing, Mensaje))
        Assert.Contains("No existe:Gasto:foto", Mensaje)
    End Sub
End Class
