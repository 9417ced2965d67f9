Imports RenleMex

Public Class ProcesadoresTests

    <Theory>
    <InlineData(False, "ftp")>
    <InlineData(True, "archivos")>
    Public Sub CopiarArchivoFTP_CreaLasCarpetasQueFaltanYSubeElArchivo(http As Boolean, carpeta As String)
        Dim raiz = Path.Combine(RunDir, carpeta)
        If Directory.Exists(Path.Combine(raiz, "ABC")) Then Directory.Delete(Path.Combine(raiz, "ABC"), True)
        File.WriteAllText(Path.Combine(RunDir, "a.txt"), "hola")

        If http Then ConApiHttp(AddressOf SubirA) Else SubirA()

        Assert.Equal("hola", File.ReadAllText(Path.Combine(raiz, "ABC", "BuzonSAT", "a.txt")))
    End Sub

    Private Shared Sub SubirA()
        UtileriasDocumentos.copiarArchivoFTP(Path.Combine(RunDir, "a.txt"), "ABC/BuzonSAT/a.txt", 0)
    End Sub

    <Fact>
    Public Sub CopiarArchivoFTP_UnaSubidaFallidaLanzaConLosNombres()
        Directory.CreateDirectory(Path.Combine(RunDir, "ftp", "ABC", "carpeta.txt"))
        Dim origen = Path.Combine(Entrada(), "a.txt")
        File.WriteAllText(origen, "hola")

        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() UtileriasDocumentos.copiarArchivoFTP(origen, "ABC/carpeta.txt", 0))

        Assert.Contains("No se pudo copiar el archivo '" & origen & "' a 'ABC/carpeta.txt'", ex.Message)
    End Sub

End Class
