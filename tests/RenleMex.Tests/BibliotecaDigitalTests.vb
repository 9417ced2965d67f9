Imports ObdeTec

' The library's HTTP file API client against the BibliotecaDigital stand-in on the address of App.config.
Public Class BibliotecaDigitalTests

    <Fact>
    Public Sub HttpFileApiManager_CreaDirectorioCopiaArchivoYLanzaElMotivoDeUnCrearFallido()
        Dim api As New HttpFileApiManager(FileManagerPropierties.FtpBase, "YOUR_API_KEY", 0, "biblioteca")
        Dim dir = "P" & Guid.NewGuid().ToString("N")
        Dim origen = Path.Combine(Path.GetTempPath(), dir & ".txt")
        File.WriteAllText(origen, "contenido")
        Dim runDir = If(Environment.GetEnvironmentVariable("RUN_DIR"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.run"))

        Assert.False(api.existeDirectorio(dir))
        api.crearDirectorio(dir)
        Assert.True(api.existeDirectorio(dir))
        Assert.False(api.existeArchivo(dir & "/" & dir & ".txt"))
        api.copiarArchivo(origen, dir)
        Assert.True(api.existeArchivo(dir & "/" & dir & ".txt"))
        Assert.Equal("contenido", File.ReadAllText(Path.Combine(runDir, "archivos", dir, dir & ".txt")))

        ' No folder can be made beneath a file: the stand-in answers Exito false with the reason.
        Dim ex = Assert.Throws(Of Exception)(Sub() api.crearDirectorio(dir & "/" & dir & ".txt/sub"))
        Assert.StartsWith("No se pudo crear el directorio. ", ex.Message)
        Assert.Contains(dir & ".txt", ex.Message)
    End Sub

End Class
